Imports System
Imports System.IO

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities

Imports DotNetNuke.Security
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Services.Tokens
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Reflection
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Framework




''' <summary>
''' 公共方法类
''' </summary>
''' <remarks></remarks>
Public Module pubModule
    ''' <summary>
    ''' Fills the list with every file in the module's TemplateCSS folder whose name matches
    ''' "*.css*". Each item uses the file name as both text and value. The "not specified" entry is
    ''' inserted after DataBind, because binding rebuilds the item list and would discard an item
    ''' added earlier.
    ''' </summary>
    Public Sub BindCSSFile(ByVal ddlCSS As DropDownList)
        Dim TemplateFolder As String = HttpContext.Current.Server.MapPath(Globals.ResolveUrl("~/desktopmodules/dnnarticle/TemplateCSS"))
        Dim dir As New DirectoryInfo(TemplateFolder)
        Dim CSSItem As ListItem
        Dim CSSFiles As System.IO.FileInfo() = dir.GetFiles("*.css*")

        ddlCSS.DataValueField = "Name"
        ddlCSS.DataTextField = "Name"
        ddlCSS.DataSource = CSSFiles
        ddlCSS.DataBind()

        ' The empty value at index 0 lets callers store "" to mean that no CSS file is chosen.
        CSSItem = New ListItem()
        CSSItem.Text = Localization.GetString("NoSpecified", GetSharedResourceFile())
        CSSItem.Value = ""
        ddlCSS.Items.Insert(0, CSSItem)
    End Sub

    ''' <summary>
    ''' A missing key or an empty string falls back to defval. Any other value is converted with
    ''' CType, so text that is not a Boolean, such as "yes", throws.
    ''' </summary>
    Public Sub SetCheckBox(ByVal Settings As Hashtable, ByVal strKey As String, ByVal ctlCheck As CheckBox, ByVal defval As Boolean)
        If Settings(strKey) IsNot Nothing AndAlso CStr(Settings(strKey)) <> "" Then
            ctlCheck.Checked = CType(Settings(strKey), Boolean)
        Else
            ctlCheck.Checked = defval
        End If
    End Sub

    ''' <summary>
    ''' Selects the item whose value equals the stored setting. If the key is absent, the current
    ''' selection is left alone. If the key is present but no item has that value, the list ends
    ''' with nothing selected, because the selection is cleared first.
    ''' </summary>
    Public Sub SetSelection(ByVal Settings As Hashtable, ByVal strKey As String, ByVal ctlCob As DropDownList)
        If Settings(strKey) IsNot Nothing Then
            ' A DropDownList throws if more than one item is marked Selected, so any earlier
            ' selection must be cleared before another item is marked.
            If ctlCob.SelectedItem IsNot Nothing Then
                ctlCob.ClearSelection()
            End If
            If ctlCob.Items.FindByValue(CStr(Settings(strKey))) IsNot Nothing Then
                ctlCob.Items.FindByValue(CStr(Settings(strKey))).Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored text, or the localized string for strKeyRes from the shared resource file
    ''' when the setting is missing or empty. A missing key also counts as empty, because
    ''' CStr(Nothing) compares equal to "".
    ''' </summary>
    Public Function SetText(ByVal Settings As Hashtable, ByVal strKey As String, ByVal strKeyRes As String) As String
        If CStr(Settings(strKey)) <> "" Then
            Return CStr(Settings(strKey))
        Else
            Return Localization.GetString(strKeyRes, GetSharedResourceFile())
        End If
    End Function

    ''' <summary>
    ''' Works like the three-argument overload, except that a missing key selects defval instead of
    ''' keeping the current selection. Example: a settings table without "Sort" and defval "Date"
    ''' selects the "Date" item if it exists.
    ''' </summary>
    Public Sub SetSelection(ByVal Settings As Hashtable, ByVal strKey As String, ByVal ctlCob As DropDownList, ByVal defval As String)
        If Settings(strKey) IsNot Nothing Then
            If ctlCob.SelectedItem IsNot Nothing Then
                ctlCob.ClearSelection()
            End If
            If ctlCob.Items.FindByValue(CStr(Settings(strKey))) IsNot Nothing Then
                ctlCob.Items.FindByValue(CStr(Settings(strKey))).Selected = True
            End If
        Else
            If ctlCob.SelectedItem IsNot Nothing Then
                ctlCob.ClearSelection()
            End If
            If ctlCob.Items.FindByValue(defval) IsNot Nothing Then
                ctlCob.Items.FindByValue(defval).Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds every portal returned by PortalController.GetPortals, showing PortalName and storing
    ''' PortalID as the value.
    ''' </summary>
    Public Sub BindPortals(ByVal cboPortals As DropDownList)
        Dim PC As New PortalController
        Dim arr As ArrayList = PC.GetPortals()
        cboPortals.DataTextField = "PortalName"
        cboPortals.DataValueField = "PortalID"
        cboPortals.DataSource = arr
        cboPortals.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the list with the pages that can edit articles for moduleid. A page qualifies if it
    ''' hosts a live copy of the article edit control, or a live separate editor control whose
    ''' "SelectedModule" setting equals moduleid. A page also qualifies if it hosts any control path
    ''' listed in the comma-separated manifests/Editors.txt file.
    ''' </summary>
    Public Sub BindEditTabs(ByVal pid As Integer, ByVal moduleid As Integer, ByVal cbotabs As DropDownList)
        Dim editorfile As String = HttpContext.Current.Server.MapPath(Globals.ResolveUrl("~/desktopmodules/dnnarticle/manifests/Editors.txt"))
        Dim strcontent As String = ""
        If File.Exists(editorfile) Then
            ' Any error while reading the manifest is swallowed, and the method carries on with no
            ' extra editor paths.
            Try
                strcontent = ReadFromTextFile(editorfile)
            Catch ex As Exception

            End Try
        End If
        ' An empty array, so the loop over extra editor paths is skipped when the manifest is
        ' missing, unreadable or empty.
        Dim arrText As String() = New String(-1) {}
        If strcontent <> "" Then
            arrText = strcontent.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        End If
        ' The last five arguments to GetPortalTabs are fixed flags. The same call is used in
        ' BindTabs and BindModules, so all three lists start from the same set of pages.
        Dim arr As ArrayList = GetPortalTabs(pid, True, True, False, False, True)

        Dim arrResult As New ArrayList
        Dim addAll As Boolean = True
        For Each tab As Entities.Tabs.TabInfo In arr

            'Load all on the first time
            If addAll Then
                arrResult.Add(tab)
                addAll = False
            End If

            Dim mc As ModuleController = New ModuleController()
            Dim dic As Dictionary(Of Integer, ModuleInfo) = mc.GetTabModules(tab.TabID)
            ' A page is added once for each matching module it holds. A page with two editor
            ' modules therefore appears twice, and the first page can appear again after its
            ' unconditional entry.
            For Each objModule As ModuleInfo In dic.Values
                If objModule.ControlSrc.ToUpper = "DesktopModules/DNNArticle/EditDNNArticle.ascx".ToUpper And objModule.IsDeleted = False Then
                    arrResult.Add(tab)
                ElseIf objModule.ControlSrc.ToUpper = "DesktopModules/DNNArticleEditor/ViewDNNArticleEditor.ascx".ToUpper And objModule.IsDeleted = False Then
                    ' The separate editor is tied to one article module through its
                    ' "SelectedModule" setting. Only editors pointing at moduleid make their page
                    ' eligible.
                    Dim ms As Hashtable = New ModuleController().GetModuleSettings(objModule.ModuleID)
                    If ms("SelectedModule") IsNot Nothing AndAlso CInt(ms("SelectedModule")) = moduleid Then
                        arrResult.Add(tab)
                    End If
                ElseIf arrText.Length > 0 Then
                    For Each items As String In arrText
                        If objModule.ControlSrc.ToUpper = items.ToUpper And objModule.IsDeleted = False Then
                            arrResult.Add(tab)
                        End If
                    Next
                End If
            Next

        Next

        cbotabs.DataTextField = "TabName"
        cbotabs.DataValueField = "TabID"
        cbotabs.DataSource = arrResult
        cbotabs.DataBind()
    End Sub

    ''' <summary>
    ''' Lists the pages that host a live copy of ViewModule, with the same unconditional first page
    ''' and the same per-module duplicates as BindEditTabs.
    ''' </summary>
    Public Sub BindTabs(ByVal pid As Integer, ByVal cbotabs As DropDownList, Optional ByVal ViewModule As String = "DesktopModules/DNNArticle/ViewDNNArticle.ascx")
        Dim arr As ArrayList = GetPortalTabs(pid, True, True, False, False, True)
        Dim arrResult As New ArrayList
        Dim addAll As Boolean = True
        For Each tab As Entities.Tabs.TabInfo In arr

            'Load all on the first time
            If addAll Then
                arrResult.Add(tab)
                addAll = False
            End If

            Dim mc As ModuleController = New ModuleController()
            Dim dic As Dictionary(Of Integer, ModuleInfo) = mc.GetTabModules(tab.TabID)
            For Each objModule As ModuleInfo In dic.Values
                If objModule.ControlSrc.ToUpper = ViewModule.ToUpper() And objModule.IsDeleted = False Then
                    ' For the default view control, a module counts only if its "ViewArticleType"
                    ' setting is absent or equals 0, 3 or 4. For any other ViewModule path, every
                    ' live instance counts.
                    If ViewModule = "DesktopModules/DNNArticle/ViewDNNArticle.ascx" Then
                        Dim ms As Hashtable = New ModuleController().GetModuleSettings(objModule.ModuleID)
                        If ms("ViewArticleType") Is Nothing Then
                            arrResult.Add(tab)
                        ElseIf CInt(ms("ViewArticleType")) = 0 Or CInt(ms("ViewArticleType")) = 3 Or CInt(ms("ViewArticleType")) = 4 Then
                            arrResult.Add(tab)
                        End If
                    Else
                        arrResult.Add(tab)
                    End If
                End If
            Next
        Next

        cbotabs.DataTextField = "TabName"
        cbotabs.DataValueField = "TabID"
        cbotabs.DataSource = arrResult
        cbotabs.DataBind()
    End Sub

    ''' <summary>
    ''' Looks up the module whose ID is the list's selected value and returns the page that holds
    ''' it. Returns Null.NullInteger when nothing is selected or no module has that ID.
    ''' </summary>
    Public Function GetSelectedTab(ByVal cbomodule As DropDownList) As Integer
        Dim mc As ModuleController = New ModuleController()

        Dim mid As Integer = -1
        If Not String.IsNullOrEmpty(cbomodule.SelectedValue) Then
            mid = Int32.Parse(cbomodule.SelectedValue)
            ' Passing Null.NullInteger as the tab ID lets GetModule find the module by ID alone,
            ' whatever page it sits on.
            Dim m As ModuleInfo = mc.GetModule(mid, Null.NullInteger)
            If m IsNot Nothing Then
                Return m.TabID
            Else
                Return Null.NullInteger
            End If
        Else
            Return Null.NullInteger
        End If
    End Function

    ''' <summary>
    ''' Returns the ID of the page holding module mid, or Null.NullInteger if no module has that ID.
    ''' </summary>
    Public Function GetSelectedTab(ByVal mid As Integer) As Integer
        Dim mc As ModuleController = New ModuleController()

        Dim m As ModuleInfo = mc.GetModule(mid, Null.NullInteger)
        If m IsNot Nothing Then
            Return m.TabID
        Else
            Return Null.NullInteger
        End If
    End Function

    ''' <summary>
    ''' Gives the same result as GetSelectedTab(moduleid) under a name that matches how callers use
    ''' it.
    ''' </summary>
    Public Function GetTabIDByModuleId(ByVal moduleid As Integer) As Integer
        Return GetSelectedTab(moduleid)
    End Function

    ''' <summary>
    ''' Reads the module's "ViewTab" setting as a page ID, and returns Null.NullInteger when the
    ''' setting is empty or absent.
    ''' </summary>
    Public Function GetViewTabidByModuleID(ByVal moduleid As Integer) As Integer
        Dim mc As New ModuleController
        Dim ms As Hashtable = mc.GetModuleSettings(moduleid)
        If ms IsNot Nothing Then
            If CStr(ms("ViewTab")) <> "" Then
                Return CInt(ms("ViewTab"))
            Else
                Return Null.NullInteger
            End If
        End If
    End Function
    ''' <summary>
    ''' Accepts the module ID as text. IsNumeric guards the parse, so non-numeric input such as ""
    ''' or "abc" returns Null.NullInteger without calling GetModule.
    ''' </summary>
    Public Function GetSelectedTab(ByVal mid As String) As Integer
        If IsNumeric(mid) Then
            Dim mc As ModuleController = New ModuleController()

            Dim m As ModuleInfo = mc.GetModule(Int32.Parse(mid), Null.NullInteger)
            If m IsNot Nothing Then
                Return m.TabID
            Else
                Return Null.NullInteger
            End If
        Else
            Return Null.NullInteger
        End If
    End Function
    ''' <summary>
    ''' Same lookup as the string GetSelectedTab, but returns the module's PortalID instead of its
    ''' page ID.
    ''' </summary>
    Public Function GetPortalIDByModuleID(ByVal mid As String) As Integer
        If IsNumeric(mid) Then
            Dim mc As ModuleController = New ModuleController()
            Dim m As ModuleInfo = mc.GetModule(Int32.Parse(mid), Null.NullInteger)
            If m IsNot Nothing Then
                Return m.PortalID
            Else
                Return Null.NullInteger
            End If
        Else
            Return Null.NullInteger
        End If
    End Function

    ''' <summary>
    ''' Returns the module's "DateFormat" setting. The built-in pattern "dd/MM/yyyy" is used when
    ''' the setting is absent or empty.
    ''' </summary>
    Public Function GetDateFormat(ByVal Moduleid As Integer) As String
        Dim mc As New ModuleController
        Dim ms As Hashtable = mc.GetModuleSettings(Moduleid)
        If ms("DateFormat") IsNot Nothing AndAlso CStr(ms("DateFormat")) <> "" Then
            Return CType(ms("DateFormat"), String)
        Else
            Return "dd/MM/yyyy"
        End If
    End Function

    ''' <summary>
    ''' Returns the whole file as text, or "" if the file does not exist. File.OpenText reads it as
    ''' UTF-8.
    ''' </summary>
    Public Function ReadFromTextFile(ByVal filename As String) As String
        Dim strTemp As String = ""
        If File.Exists(filename) Then
            Dim sr As StreamReader
            sr = File.OpenText(filename)
            strTemp = sr.ReadToEnd()
            sr.Close()
        End If
        Return strTemp
    End Function

    ''' <summary>
    ''' File.CreateText creates the file, or empties an existing one, so content replaces whatever
    ''' was there. It does not append.
    ''' </summary>
    Public Sub WriteToTextFile(ByVal filename As String, ByVal content As String)
        Dim s As StreamWriter
        s = File.CreateText(filename)
        s.Write(content)
        s.Close()
    End Sub

    ''' <summary>
    ''' Picks a template from settings. If the type setting is "1", the template is read from the
    ''' file named in TemplateFileSetting, resolved under Path. Any other type, including a missing
    ''' one, uses the inline text in TemplateTextSetting. DefaultTemplate is kept when the chosen
    ''' source is empty. Example: type "1" with file "list.htm" reads Path + "list.htm". Type "0"
    ''' with empty text returns DefaultTemplate.
    ''' </summary>
    Public Function GetTemplate(ByVal Settings As Hashtable, ByVal TemplateTypeSetting As String, ByVal TemplateFileSetting As String, ByVal TemplateTextSetting As String, ByVal DefaultTemplate As String, ByVal Path As String, ByVal server As HttpServerUtility) As String
        Dim strTemplate As String
        strTemplate = DefaultTemplate
        If Settings(TemplateTypeSetting) IsNot Nothing AndAlso CStr(Settings(TemplateTypeSetting)) <> "" Then
            If CStr(Settings(TemplateTypeSetting)) = "1" Then
                If Settings(TemplateFileSetting) IsNot Nothing AndAlso CStr(Settings(TemplateFileSetting)) <> "" Then
                    ' A named file that does not exist gives "" from ReadFromTextFile, so the
                    ' default is replaced by an empty template, not kept.
                    strTemplate = ReadFromTextFile(server.MapPath(Path + CStr(Settings(TemplateFileSetting))))
                End If
            Else
                If Settings(TemplateTextSetting) IsNot Nothing AndAlso CStr(Settings(TemplateTextSetting)) <> "" Then
                    strTemplate = CStr(Settings(TemplateTextSetting))
                End If
            End If
        Else
            If Settings(TemplateTextSetting) IsNot Nothing AndAlso CStr(Settings(TemplateTextSetting)) <> "" Then
                strTemplate = CStr(Settings(TemplateTextSetting))
            End If
        End If
        Return strTemplate

    End Function

    ''' <summary>
    ''' Same as the four-argument overload, with the "All Users" entry included.
    ''' </summary>
    Public Sub InitRole(ByVal strRoles As String, ByVal ctl As CheckBoxList, ByVal portalid As Integer)
        InitRole(strRoles, ctl, portalid, True)
    End Sub

    ''' <summary>
    ''' Binds an optional "All Users" entry followed by every portal role, using role names as
    ''' values. It then checks each name found in the semicolon-separated strRoles. Example:
    ''' "Editors;All Users;" checks those two items. The empty piece after the final semicolon is
    ''' skipped, and names that match no item are ignored.
    ''' </summary>
    Public Sub InitRole(ByVal strRoles As String, ByVal ctl As CheckBoxList, ByVal portalid As Integer, ByVal AddAllUsers As Boolean)
        Dim arrListItem As New ArrayList
        If AddAllUsers Then
            arrListItem.Add(New ListItem("All Users", "All Users"))
        End If

        Dim rc As New RoleController
        Dim arr As ArrayList = rc.GetPortalRoles(portalid)
        For Each r As RoleInfo In arr
            arrListItem.Add(New ListItem(r.RoleName, r.RoleName))
        Next

        ctl.DataTextField = "Text"
        ctl.DataValueField = "Value"
        ctl.DataSource = arrListItem
        ctl.DataBind()

        Dim arrSelectedRole As New ArrayList
        Dim ar As Array = Split(strRoles, ";")
        For Each s As String In ar
            If s <> "" AndAlso ctl.Items.FindByValue(s) IsNot Nothing Then
                ctl.Items.FindByValue(s).Selected = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Single-choice version: a "&lt;Not Specified&gt;" entry with an empty value comes first, then
    ''' the portal roles. strRole is selected only if it matches an item's value exactly.
    ''' </summary>
    Public Sub InitRole(ByVal strRole As String, ByVal ctl As DropDownList, ByVal portalid As Integer)
        Dim arrListItem As New ArrayList
        arrListItem.Add(New ListItem("<Not Specified>", ""))

        Dim rc As New RoleController
        Dim arr As ArrayList = rc.GetPortalRoles(portalid)
        For Each r As RoleInfo In arr
            arrListItem.Add(New ListItem(r.RoleName, r.RoleName))
        Next
        ctl.DataTextField = "Text"
        ctl.DataValueField = "Value"
        ctl.DataSource = arrListItem
        ctl.DataBind()

        If strRole <> "" AndAlso ctl.Items.FindByValue(strRole) IsNot Nothing Then
            ctl.Items.FindByValue(strRole).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Joins the checked values with a trailing semicolon after each one, then appends
    ''' adminrolename unless the list already contains it followed by a semicolon. Example: checked
    ''' "All Users" and "Editors" with admin role "Administrators" gives "All
    ''' Users;Editors;Administrators;". When nothing is checked the result stays "", with no admin
    ''' role added.
    ''' </summary>
    Public Function GetRoleFromControl(ByVal ctl As CheckBoxList, ByVal adminrolename As String) As String
        Dim objModuleController As New ModuleController
        Dim strRoleList As String = ""
        For Each item As ListItem In ctl.Items
            If item.Selected Then
                strRoleList = strRoleList + item.Value + ";"
            End If
        Next

        If strRoleList <> "" Then
            'add administrator role to viewroles
            If strRoleList.IndexOf(adminrolename + ";") = -1 Then
                strRoleList = strRoleList + adminrolename + ";"
            End If
        End If
        Return strRoleList
    End Function

    ''' <summary>
    ''' Checks the items whose values appear in the comma-separated setting. Items that are already
    ''' checked stay checked, because nothing is cleared first.
    ''' </summary>
    Public Sub setCheckList(ByVal settings As Hashtable, ByVal key As String, ByVal chk As CheckBoxList)
        Dim strValue As String = CStr(settings(key))
        If strValue <> "" Then
            Dim arr As String() = strValue.Split(",".ToCharArray())
            For Each var As String In arr
                If chk.Items.FindByValue(var) IsNot Nothing Then
                    chk.Items.FindByValue(var).Selected = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Joins the checked values with commas and drops the final comma. Example: checked "a" and "c"
    ''' gives "a,c"; nothing checked gives "". This is the format setCheckList reads back.
    ''' </summary>
    Public Function GetCheckListValue(ByVal chk As CheckBoxList) As String
        Dim strResult As String = ""
        For Each item As ListItem In chk.Items
            If item.Selected Then
                strResult = strResult + item.Value + ","
            End If
        Next

        If strResult <> "" Then
            strResult = strResult.Substring(0, strResult.Length - 1)
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Keeps an article if the current user is in its ViewRoles. An article with empty ViewRoles is
    ''' also kept if it has no categories, or if any of its categories has empty ViewRoles or a role
    ''' the user holds. An article whose own ViewRoles are non-empty and exclude the user is
    ''' dropped, whatever its categories allow. Input order is kept.
    ''' </summary>
    Public Function GetPermissionList(ByVal colDNNArticles As List(Of DNNArticleInfo)) As List(Of DNNArticleInfo)
        Dim arc As New ArticleAssignedCategoriesController
        Dim colUserDNNArticles As New List(Of DNNArticleInfo)
        For Each myDnnArticle As DNNArticleInfo In colDNNArticles
            If PortalSecurity.IsInRoles(myDnnArticle.ViewRoles) Then
                colUserDNNArticles.Add(myDnnArticle)
            Else
                'crosscheck with categories permission
                If myDnnArticle.ViewRoles = "" Then
                    Dim cats As List(Of CategoryInfo) = arc.GetArticleCategoriesByArticleID(myDnnArticle.ItemId)
                    If cats.Count = 0 Then
                        colUserDNNArticles.Add(myDnnArticle)
                    Else
                        For Each cat As CategoryInfo In cats
                            If cat.ViewRoles = "" Or PortalSecurity.IsInRoles(cat.ViewRoles) Then
                                colUserDNNArticles.Add(myDnnArticle)
                                ' Exit For stops after the first category that grants access, so
                                ' an article is added at most once.
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Next
        Return colUserDNNArticles
    End Function

    ''' <summary>
    ''' Turns a "FileID=n" link into the file's folder plus file name within the portal. Example:
    ''' "FileID=12" looks up file 12 and returns Folder + FileName. Any other non-empty text is
    ''' returned unchanged. An empty input, or an unknown file ID, gives "".
    ''' </summary>
    Public Function GetURL(ByVal s As String, ByVal portalid As Integer) As String
        If s = "" Then
            Return ""
        End If
        Dim newlink As String = ""
        Dim objFile As FileController = New FileController()
        If s.ToLower.IndexOf("fileid=") >= 0 Then
            ' The text is lower-cased and every "fileid=" is removed, so only the digits should
            ' remain for the parse that follows.
            Dim strFid As String = s.ToLower.Replace("fileid=", "")
            Dim objfileinfo As DotNetNuke.Services.FileSystem.FileInfo = Nothing
            If strFid <> "" Then
                objfileinfo = objFile.GetFileById(Int32.Parse(strFid, Globalization.NumberStyles.Number), portalid)
            End If
            If objfileinfo IsNot Nothing Then
                newlink = objfileinfo.Folder + objfileinfo.FileName
            End If
        Else
            'attachement
            newlink = s
        End If
        Return newlink
    End Function

    ''' <summary>
    ''' Replaces each [PROPERTYNAME] token, upper-cased with a fixed culture, with that property's
    ''' value on obj. Property values of "-1", "" or Nothing become empty text. The conditional
    ''' blocks are resolved first by ProcessExist, so tokens inside a block that is removed never
    ''' get replaced.
    ''' </summary>
    Public Function ProcessPropertyTokens(ByVal obj As Object, ByVal mytype As Type, ByVal Template As String) As String
        Dim strResult As String = ProcessExist(obj, mytype, Template)
        Dim arrProperties As ArrayList = CBO.GetPropertyInfo(mytype)
        Dim j As Integer
        Dim property1 As PropertyInfo
        For j = 0 To arrProperties.Count - 1
            property1 = CType(arrProperties(j), PropertyInfo)
            ' The en-us culture keeps the upper-casing the same whatever the thread culture is, so
            ' tokens always match their uppercase form in the template.
            If strResult.IndexOf("[" + property1.Name.ToUpper(CultureInfo.GetCultureInfo("en-us")) + "]") <> -1 Then
                Dim strValue As String
                If DataBinder.Eval(obj, property1.Name) IsNot Nothing Then
                    strValue = DataBinder.Eval(obj, property1.Name).ToString()
                    If strValue = "-1" Or strValue = "" Then
                        strValue = ""
                    End If
                Else
                    strValue = ""
                End If
                strResult = strResult.Replace("[" + property1.Name.ToUpper(CultureInfo.GetCultureInfo("en-us")) + "]", strValue)
            End If
        Next j

        Return strResult
    End Function

    ''' <summary>
    ''' Resolves the blocks [IFEXIST:NAME]...[/IFEXIST:NAME] and
    ''' [IFNOTEXIST:NAME]...[/IFNOTEXIST:NAME] for every property of mytype. A property counts as
    ''' existing when its value is not Nothing, not a DotNetNuke null and not empty text. Example:
    ''' with a non-empty Title, IFNOTEXIST:TITLE blocks are deleted and IFEXIST:TITLE markers are
    ''' removed with their content kept. With an empty Title it works the other way round.
    ''' </summary>
    Public Function ProcessExist(ByVal obj As Object, ByVal mytype As Type, ByVal Template As String) As String
        Dim strResult As String = Template
        Dim strValue As String = ""
        Dim arrProperties As ArrayList = CBO.GetPropertyInfo(mytype)
        Dim j As Integer
        Dim property1 As PropertyInfo
        For j = 0 To arrProperties.Count - 1
            property1 = CType(arrProperties(j), PropertyInfo)
            Dim strName As String = property1.Name.ToUpper(CultureInfo.GetCultureInfo("en-us"))
            If DataBinder.Eval(obj, property1.Name) IsNot Nothing AndAlso Not Null.IsNull(DataBinder.Eval(obj, property1.Name)) AndAlso DataBinder.Eval(obj, property1.Name).ToString() <> "" Then
                ' The lazy [\s\S]*? can span line breaks but stops at the nearest closing marker,
                ' so each block of the same name is removed on its own.
                Dim reg As New Regex("\[IFNOTEXIST:" + strName + "\][\s\S]*?\[/IFNOTEXIST:" + strName + "\]")
                Dim mc As MatchCollection = reg.Matches(strResult)
                For Each m As Match In mc
                    strResult = strResult.Replace(m.Value, "")
                Next
                strResult = strResult.Replace("[IFEXIST:" + strName + "]", "").Replace("[/IFEXIST:" + strName + "]", "")
            Else
                Dim reg As New Regex("\[IFEXIST:" + strName + "\][\s\S]*?\[/IFEXIST:" + strName + "\]")
                Dim mc As MatchCollection = reg.Matches(strResult)
                For Each m As Match In mc
                    strResult = strResult.Replace(m.Value, "")
                Next
                strResult = strResult.Replace("[IFNOTEXIST:" + strName + "]", "").Replace("[/IFNOTEXIST:" + strName + "]", "")
            End If
        Next j

        Return strResult
    End Function

    ''' <summary>
    ''' Replaces [key], [key:w] and [key:w,h] tokens with an img tag. Sizes may carry a % sign.
    ''' Example: "[IMAGE:200,50%]" gives width='200' height='50%'. A URL with "://" after its first
    ''' character is used as is; any other URL is prefixed with RootDir. An empty URL removes every
    ''' token.
    ''' </summary>
    Public Function ProcessImageURL(ByVal strContent As String, ByVal key As String, ByVal URL As String, ByVal Alt As String, ByVal RootDir As String) As String
        Dim strResult As String = strContent
        Dim strAlt As String = "image"
        If Alt <> "" Then
            ' Quotes are stripped because the alt text goes inside a single-quoted attribute.
            strAlt = Alt.Replace("'", "").Replace("""", "")
        End If
        Dim strLink As String = "<img src='{0}' {1} {2} border='0' alt='{3}'/>"
        Dim realURL As String
        If URL <> "" Then
            If URL.IndexOf("://") > 0 Then
                realURL = URL
            Else
                realURL = RootDir + URL
            End If
        Else
            realURL = ""
        End If
        Dim reg As Regex
        ' key is placed into the pattern unescaped, so callers should pass plain word characters.
        reg = New Regex("\[" + key + ":?\d*%?,?\d*%?\]")
        Dim mc As MatchCollection = reg.Matches(strResult)
        For Each m As Match In mc
            If realURL = "" Then
                strResult = strResult.Replace(m.Value, "")
            Else
                Dim strImage As String
                Dim strHeight As String = ""
                Dim strWidth As String = ""
                If m.Value.IndexOf(":") > 0 Then
                    Dim s As String = m.Value.Replace("[" + key + ":", "").Replace("]", "")
                    If s <> "" Then
                        Dim arr As String() = s.Split(",".ToCharArray(), StringSplitOptions.None)
                        If arr(0) <> "" Then
                            strWidth = "width='" + arr(0) + "'"
                        End If
                        If arr.Length > 1 Then
                            If arr(1) <> "" Then
                                strHeight = "height='" + arr(1) + "'"
                            End If
                        End If
                    End If
                End If
                strImage = String.Format(strLink, realURL, strWidth, strHeight, strAlt)
                strResult = strResult.Replace(m.Value, strImage)

            End If
        Next
        Return strResult
    End Function

    ''' <summary>
    ''' First replaces the plain [strKey] token with the URL. Each [strKey:text],
    ''' [strKey:text,class] or [strKey:text,class,target] token then becomes an anchor. Example:
    ''' "[LINK:More,btn,blank]" gives &lt;a href='url'  target='_blank'
    ''' class='btn'&gt;More&lt;/a&gt;. With an empty URL every such token is removed.
    ''' </summary>
    Public Function ProcessLink(ByVal strContent As String, ByVal strKey As String, ByVal rlturl As String) As String
        Dim strResult As String = strContent.Replace("[" + strKey + "]", rlturl)

        Dim reg As Regex
        reg = New Regex("\[" + strKey + ":\w+,?.+?,?.+?\]")
        Dim mc As MatchCollection = reg.Matches(strResult)
        For Each m As Match In mc
            Dim s As String = m.Value.Replace("[" + strKey + ":", "").Replace("]", "")
            If rlturl <> "" Then
                If s <> "" Then
                    Dim arrStr As String() = s.Split(",".ToCharArray())
                    s = "<a href='" + rlturl + "'"
                    If arrStr.Length = 1 Then ' has text
                        s += ">" + arrStr(0) + "</a>"
                    ElseIf arrStr.Length = 2 Then ' has text+classname
                        s = s + "  class='" + arrStr(1) + "'>" + arrStr(0) + "</a>"
                    ElseIf arrStr.Length = 3 Then ' has text+classname+linkview
                        ' The third part is prefixed with an underscore to form the target value,
                        ' so "blank" becomes "_blank".
                        s = s + "  target='_" + arrStr(2) + "' class='" + arrStr(1) + "'>" + arrStr(0) + "</a>"
                    End If
                End If
            Else
                s = ""
            End If
            strResult = strResult.Replace(m.Value, s)
        Next

        Return strResult
    End Function


    ''' <summary>
    ''' Uses the page that holds moduleid as the edit page, and adds no rurl parameter.
    ''' </summary>
    Public Function GetArticleEditURL(ByVal itemid As Integer, ByVal moduleid As Integer, ByVal PortalSettings As PortalSettings) As String
        Return GetArticleEditURL(itemid, moduleid, PortalSettings, "")
    End Function
    ''' <summary>
    ''' Looks up the page holding moduleid and passes it to the full overload.
    ''' </summary>
    Public Function GetArticleEditURL(ByVal itemid As Integer, ByVal moduleid As Integer, ByVal PortalSettings As PortalSettings, ByVal rurl As String) As String
        Return GetArticleEditURL(itemid, moduleid, GetSelectedTab(moduleid), PortalSettings, rurl)
    End Function
    ''' <summary>
    ''' The module's "EditTab" setting, when set, sends editing to that page with ItemID and
    ''' moduleid parameters. Otherwise the URL opens the "Edit" control on Tabid with ItemID and mid
    ''' parameters. It also passes the active tab's skin and container paths minus their last five
    ''' characters, so the edit view keeps the current look. A non-empty rurl is URL-encoded and
    ''' appended.
    ''' </summary>
    Public Function GetArticleEditURL(ByVal itemid As Integer, ByVal moduleid As Integer, ByVal Tabid As Integer, ByVal PortalSettings As PortalSettings, Optional ByVal rurl As String = "") As String
        Dim mc As ModuleController = New ModuleController()
        Dim ms As Hashtable = mc.GetModuleSettings(moduleid)
        Dim iTabid As Integer
        If CStr(ms("EditTab")) <> "" Then
            ' Int32.Parse throws if EditTab holds non-numeric text.
            iTabid = Int32.Parse(CStr(ms("EditTab")))
        Else
            iTabid = Null.NullInteger
        End If

        Dim url As String
        If Null.IsNull(iTabid) Then
            ' When no PortalSettings are passed in, the current request's portal settings are
            ' used, because the skin and container paths come from its ActiveTab.
            If PortalSettings Is Nothing Then
                PortalSettings = PortalController.GetCurrentPortalSettings
            End If
            If rurl = "" Then
                url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString(), "SkinSrc=" + PortalSettings.ActiveTab.SkinSrc.Substring(0, PortalSettings.ActiveTab.SkinSrc.Length - 5), "ContainerSrc=" + PortalSettings.ActiveTab.ContainerSrc.Substring(0, PortalSettings.ActiveTab.ContainerSrc.Length - 5))
            Else
                url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString(), "SkinSrc=" + PortalSettings.ActiveTab.SkinSrc.Substring(0, PortalSettings.ActiveTab.SkinSrc.Length - 5), "ContainerSrc=" + PortalSettings.ActiveTab.ContainerSrc.Substring(0, PortalSettings.ActiveTab.ContainerSrc.Length - 5), "rurl=" + HttpUtility.UrlEncode(rurl))
            End If
        Else
            If rurl = "" Then
                url = Globals.NavigateURL(iTabid, "", "ItemID=" + itemid.ToString(), "moduleid=" + moduleid.ToString())
            Else
                url = Globals.NavigateURL(iTabid, "", "ItemID=" + itemid.ToString(), "moduleid=" + moduleid.ToString(), "rurl=" + HttpUtility.UrlEncode(rurl))
            End If
        End If
        Return url
    End Function
    ''' <summary>
    ''' Same choice between the EditTab page and the Edit control as the other overload. Instead of
    ''' rurl, a returnTabID that is not null adds "rtab". When editviewarticle is True it also adds
    ''' "rarticleid" with the item ID. Without PortalSettings no skin or container parameters are
    ''' added, and every branch builds the same URL.
    ''' </summary>
    Public Function GetArticleEditURL(ByVal itemid As Integer, ByVal moduleid As Integer, ByVal Tabid As Integer, ByVal PortalSettings As PortalSettings, ByVal returnTabID As Integer, ByVal editviewarticle As Boolean) As String
        Dim mc As ModuleController = New ModuleController()
        Dim ms As Hashtable = mc.GetModuleSettings(moduleid)
        Dim iTabid As Integer
        If CStr(ms("EditTab")) <> "" Then
            iTabid = Int32.Parse(CStr(ms("EditTab")))
        Else
            iTabid = Null.NullInteger
        End If
        Dim url As String
        If Null.IsNull(iTabid) Then
            If PortalSettings IsNot Nothing Then
                If Null.IsNull(returnTabID) Then
                    url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString(), "SkinSrc=" + PortalSettings.ActiveTab.SkinSrc.Substring(0, PortalSettings.ActiveTab.SkinSrc.Length - 5), "ContainerSrc=" + PortalSettings.ActiveTab.ContainerSrc.Substring(0, PortalSettings.ActiveTab.ContainerSrc.Length - 5))
                Else
                    If editviewarticle = False Then
                        url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString(), "SkinSrc=" + PortalSettings.ActiveTab.SkinSrc.Substring(0, PortalSettings.ActiveTab.SkinSrc.Length - 5), "ContainerSrc=" + PortalSettings.ActiveTab.ContainerSrc.Substring(0, PortalSettings.ActiveTab.ContainerSrc.Length - 5), "rtab=" + returnTabID.ToString())
                    Else
                        url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString(), "SkinSrc=" + PortalSettings.ActiveTab.SkinSrc.Substring(0, PortalSettings.ActiveTab.SkinSrc.Length - 5), "ContainerSrc=" + PortalSettings.ActiveTab.ContainerSrc.Substring(0, PortalSettings.ActiveTab.ContainerSrc.Length - 5), "rtab=" + returnTabID.ToString(), "rarticleid=" + itemid.ToString())
                    End If
                End If
            Else
                If Null.IsNull(returnTabID) Then
                    url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString())
                Else
                    If editviewarticle = False Then
                        url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString())
                    Else
                        url = Globals.NavigateURL(Tabid, "Edit", "ItemID=" + itemid.ToString(), "mid=" + moduleid.ToString())
                    End If
                End If
            End If
        Else
            If Null.IsNull(returnTabID) Then
                url = Globals.NavigateURL(iTabid, "", "ItemID=" + itemid.ToString(), "moduleid=" + moduleid.ToString())
            Else
                If editviewarticle = False Then
                    url = Globals.NavigateURL(iTabid, "", "ItemID=" + itemid.ToString(), "moduleid=" + moduleid.ToString(), "rtab=" + returnTabID.ToString())
                Else
                    url = Globals.NavigateURL(iTabid, "", "ItemID=" + itemid.ToString(), "moduleid=" + moduleid.ToString(), "rtab=" + returnTabID.ToString(), "rarticleid=" + itemid.ToString())
                End If
            End If
        End If
        Return url
    End Function


    ''' <summary>
    ''' Same as the four-argument overload, with no leading "none" entry.
    ''' </summary>
    Public Sub BindModules(ByVal pid As Integer, ByVal cboModules As DropDownList, ByVal ViewModule As String)
        BindModules(pid, cboModules, ViewModule, False)
    End Sub

    ''' <summary>
    ''' Lists every live instance of the ViewModule control in the portal as
    ''' "PageName-&gt;ModuleTitle", with the module ID as the value. If None_Specified is True, a
    ''' localized "&lt;None_Specified&gt;" entry whose value is Null.NullInteger as text comes
    ''' first, so callers can tell "no module" apart from a real ID.
    ''' </summary>
    Public Sub BindModules(ByVal pid As Integer, ByVal cboModules As DropDownList, ByVal ViewModule As String, ByVal None_Specified As Boolean)
        Dim arr As ArrayList = GetPortalTabs(pid, True, True, False, False, True)
        Dim arrResult As New ArrayList
        If None_Specified Then
            Dim None_specified_item As New ListItem
            None_specified_item.Text = "<" + Localization.GetString("None_Specified") + ">"
            None_specified_item.Value = Null.NullInteger.ToString
            arrResult.Add(None_specified_item)
        End If
        Dim addAll As Boolean = True
        For Each tab As Entities.Tabs.TabInfo In arr
            Dim mc As ModuleController = New ModuleController()
            Dim dic As Dictionary(Of Integer, ModuleInfo) = mc.GetTabModules(tab.TabID)
            For Each objModule As ModuleInfo In dic.Values
                If objModule.ControlSrc.ToUpper = ViewModule.ToUpper() And objModule.IsDeleted = False Then
                    Dim li As New ListItem(tab.TabName + "->" + objModule.ModuleTitle, objModule.ModuleID.ToString())
                    arrResult.Add(li)
                End If
            Next
        Next

        cboModules.DataTextField = "Text"
        cboModules.DataValueField = "Value"
        cboModules.DataSource = arrResult
        cboModules.DataBind()
    End Sub

    ''' <summary>
    ''' Returns True only when the database holds a user table with the
    ''' SmartThinker_UserProfileFriend suffix. The query counts matching sysobjects rows through
    ''' GetDNNArticlesBySQL. The {databaseOwner}{objectQualifier} tokens are passed in the query
    ''' text as written.
    ''' </summary>
    Public Function STUPInstalled() As Boolean
        Dim strSQL As New StringBuilder
        strSQL.Append("select count(*) as c from dbo.sysobjects where id = object_id(N'{databaseOwner}{objectQualifier}SmartThinker_UserProfileFriend') and OBJECTPROPERTY(id, N'IsTable') = 1")
        Dim dr As IDataReader = DataProvider.Instance().GetDNNArticlesBySQL(strSQL.ToString())
        Dim flag As Boolean = False
        If dr.Read Then
            Dim i As Integer = CType(dr(0), Integer)
            If i > 0 Then
                flag = True
            Else
                flag = False
            End If
        Else
            flag = False
        End If
        ' The reader is closed on both paths before returning. An exception thrown while reading
        ' would skip this close.
        dr.Close()
        Return flag
    End Function

    ''' <summary>
    ''' Like GetViewTabidByModuleID, it returns the "ViewTab" setting as a page ID or
    ''' Null.NullInteger, converting the value with CType.
    ''' </summary>
    Public Function GetViewTabByModuleID(ByVal moduleid As Integer) As Integer
        Dim mc As New ModuleController
        Dim ms As Hashtable = mc.GetModuleSettings(moduleid)
        If ms("ViewTab") IsNot Nothing AndAlso CStr(ms("ViewTab")) <> "" Then
            Return CType(ms("ViewTab"), Integer)
        Else
            Return Null.NullInteger
        End If
    End Function

    ''' <summary>
    ''' Treats each top-level menu item's text as a resource key in localfile. The text is replaced
    ''' only when a non-empty translation exists. Child items are not visited.
    ''' </summary>
    Public Sub LocalizationMenu(ByVal menu As Menu, ByVal localfile As String)
        Dim itm As MenuItem
        For Each itm In menu.Items
            If itm.Text <> "" AndAlso Localization.GetString(itm.Text, localfile) <> "" Then
                itm.Text = Localization.GetString(itm.Text, localfile)
            End If
        Next
    End Sub

    ''' <summary>
    ''' In edit mode only the module control is hidden, so the surrounding container stays visible
    ''' for editing. Otherwise the method climbs the parent chain to the enclosing Container and
    ''' hides it, removing the title and frame as well.
    ''' </summary>
    Public Sub HideMe(ByVal ctl As PortalModuleBase)
        If ctl.IsEditable Then
            DirectCast(ctl, System.Web.UI.Control).Visible = False
        Else
            Dim c As Control = CType(ctl, System.Web.UI.Control)
            While Not TypeOf c Is DotNetNuke.UI.Containers.Container
                c = c.Parent
            End While
            If TypeOf c Is DotNetNuke.UI.Containers.Container Then
                CType(c, System.Web.UI.Control).Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks up the parent chain and returns the first PortalModuleBase, which may be ctl itself.
    ''' Returns Nothing when the top of the tree is reached without finding one.
    ''' </summary>
    Public Function GetParentModule(ByVal ctl As Control) As PortalModuleBase
        Dim obj As Control = ctl
        While Not TypeOf obj Is PortalModuleBase
            If obj.Parent Is Nothing Then
                Return Nothing
            End If
            obj = obj.Parent
        End While
        Return CType(obj, PortalModuleBase)
    End Function

    ''' <summary>
    ''' Returns the text from the first "&lt;key&gt;" up to and including the first "&lt;/key&gt;",
    ''' with both tags kept. Example: "&lt;a&gt;&lt;b&gt;x&lt;/b&gt;&lt;/a&gt;" with key "b" gives
    ''' "&lt;b&gt;x&lt;/b&gt;". If either tag is missing the result is "".
    ''' </summary>
    Public Function GetXMLPiece(ByVal content As String, ByVal key As String) As String
        Dim strResult As String = ""
        If content.IndexOf("<" + key + ">") >= 0 And _
           content.IndexOf("</" + key + ">") > 0 Then
            strResult = content.Substring(content.IndexOf("<" + key + ">"), content.IndexOf("</" + key + ">") + ("</" + key + ">").Length - content.IndexOf("<" + key + ">"))
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Strips script, iframe and frameset blocks, then HTML-decodes the text and strips again, so
    ''' blocks written as entities such as &amp;lt;script&amp;gt; are also caught. The whole result
    ''' is HTML-encoded, so any markup that remains is shown as text.
    ''' </summary>
    Public Function Fliter(ByVal s As String) As String
        Dim str As String = s
        str = _fliter(str)
        str = _fliter(HttpUtility.HtmlDecode(str))
        Return HttpUtility.HtmlEncode(str)
    End Function

    Private Function _fliter(ByVal s As String) As String
        Dim str As String = s
        ' The greedy [\s\S]+ runs from the first opening tag to the last closing tag, so
        ' everything between two separate script blocks is removed as well.
        Dim re1 As New Regex("<script[\s\S]+</script *>", RegexOptions.IgnoreCase)
        Dim re2 As New Regex("<iframe[\s\S]+</iframe *>", RegexOptions.IgnoreCase)
        Dim re3 As New Regex("<frameset[\s\S]+</frameset *>", RegexOptions.IgnoreCase)

        str = re1.Replace(str, "")
        str = re2.Replace(str, "")
        str = re3.Replace(str, "")
        Return str
    End Function

    ''' <summary>
    ''' The shared resource file used by every localized lookup in this module.
    ''' </summary>
    Public Function GetSharedResourceFile() As String
        Return "~/desktopmodules/DNNArticle/App_LocalResources/SharedResources.resx"
    End Function

    ''' <summary>
    ''' Replaces each [RESX:Key] token with that key's string from the shared resource file. A
    ''' missing string gives "", and an empty template returns "".
    ''' </summary>
    Public Function ProcessTemplate(ByVal Template As String) As String
        If Template <> "" Then
            Dim strResult As String = Template
            Dim reg As Regex

            reg = New Regex("\[RESX:\w+\]")
            Dim mc As MatchCollection = reg.Matches(strResult)
            For Each m As Match In mc
                Dim key As String = m.Value.Replace("[RESX:", "").Replace("]", "")
                If key <> "" Then
                    Dim strRes As String = Localization.GetString(key, GetSharedResourceFile())
                    If strRes Is Nothing Then
                        strRes = ""
                    End If
                    strResult = strResult.Replace(m.Value, strRes)
                End If
            Next
            Return strResult
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the module's "EnableMultiLanguage" setting is true, the current
    ''' culture name is not empty, and it differs from the module's "DefaultLanguage". Example:
    ''' default "en-US" while the thread culture is "de-DE" returns True, so translated titles are
    ''' used.
    ''' </summary>
    Public Function EnableMultiLanguage(ByVal moduleid As Integer) As Boolean
        Dim mc As ModuleController = New ModuleController()
        Dim ms As Hashtable = mc.GetModuleSettings(moduleid)
        If ms("EnableMultiLanguage") IsNot Nothing AndAlso CType(ms("EnableMultiLanguage"), Boolean) AndAlso CType(ms("DefaultLanguage"), String) <> CurrentLanguage() AndAlso CurrentLanguage() <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the culture name of the current thread, such as "en-US", as the language code.
    ''' </summary>
    Public Function CurrentLanguage() As String
        Dim strLang As String = System.Threading.Thread.CurrentThread.CurrentCulture.ToString()
        Return strLang
    End Function

    ''' <summary>
    ''' Binds all supported locales, then adds "en-US" and the portal's default language at the top
    ''' if either is missing. The portal default is inserted last, so it ends up first. The
    ''' DefaultLanguage passed in is then removed, so the list holds only the other languages.
    ''' </summary>
    Public Sub LoadLanguage(ByVal cboLanguage As DropDownList, ByVal portalsettings As PortalSettings, ByVal DefaultLanguage As String)
        Dim locals As LocaleCollection = Localization.GetSupportedLocales
        Dim arrlocal As New ArrayList
        For Each local As Locale In locals.AllValues
            arrlocal.Add(local)
        Next
        cboLanguage.DataSource = arrlocal
        cboLanguage.DataTextField = "Text"
        cboLanguage.DataValueField = "Code"
        cboLanguage.DataBind()
        If cboLanguage.Items.FindByValue("en-US") Is Nothing Then
            cboLanguage.Items.Insert(0, New ListItem("English", "en-US"))
        End If
        If portalsettings IsNot Nothing AndAlso cboLanguage.Items.FindByValue(portalsettings.DefaultLanguage) Is Nothing Then
            cboLanguage.Items.Insert(0, New ListItem(portalsettings.DefaultLanguage, portalsettings.DefaultLanguage))
        End If
        If DefaultLanguage <> "" AndAlso cboLanguage.Items.FindByValue(DefaultLanguage) IsNot Nothing Then
            Dim itm As ListItem = cboLanguage.Items.FindByValue(DefaultLanguage)
            cboLanguage.Items.Remove(itm)
        End If
    End Sub

    ''' <summary>
    ''' Same as the full overload, without removing any default language.
    ''' </summary>
    Public Sub LoadLanguage(ByVal cboLanguage As DropDownList, ByVal portalsettings As PortalSettings)
        LoadLanguage(cboLanguage, portalsettings, "")
    End Sub

    ''' <summary>
    ''' Binds only the supported locales plus "en-US", with no portal default added and nothing
    ''' removed.
    ''' </summary>
    Public Sub LoadLanguage(ByVal cboLanguage As DropDownList)
        LoadLanguage(cboLanguage, Nothing, "")
    End Sub

    ''' <summary>
    ''' Same as the full overload without portal settings, so only DefaultLanguage is removed.
    ''' </summary>
    Public Sub LoadLanguage(ByVal cboLanguage As DropDownList, ByVal DefaultLanguage As String)
        LoadLanguage(cboLanguage, Nothing, DefaultLanguage)
    End Sub

    ''' <summary>
    ''' Builds the opening marquee tag from the "Height", "Width", "Scrollamount", "Delay",
    ''' "Behavior" and "Direction" settings. Width and height are written both as inline style and
    ''' as attributes. Missing values give empty attributes. Returns "" when scrolling is disabled,
    ''' or when any exception occurs while building the tag.
    ''' </summary>
    Public Function ShowRollBegin(ByVal ms As Hashtable) As String
        If Not isEnabled(ms) Then Return ""
        Dim sb As New System.Text.StringBuilder
        Try
            Dim Height As String = CType(ms("Height"), String)
            Dim Width As String = CType(ms("Width"), String)

            sb.Append("<marquee style=' ")
            'Height
            If Height IsNot Nothing AndAlso Height <> "" Then
                sb.Append("HEIGHT:" + Height + "px; ")
            End If
            'Width
            If Width IsNot Nothing AndAlso Width <> "" Then
                sb.Append("WIDTH:" + Width + "px; ")
            End If

            sb.Append("' ")

            'Height attrubute
            If Height IsNot Nothing AndAlso Height <> "" Then
                sb.Append(" height='" + Height + "px' ")
            End If
            'Width attribute
            If Width IsNot Nothing AndAlso Width <> "" Then
                sb.Append(" width='" + Width + "px' ")
            End If

            'Scroll Amount
            sb.Append("scrollamount='" + CType(ms("Scrollamount"), String) + "' ")
            'Delay
            sb.Append("scrolldelay='" + CType(ms("Delay"), String) + "' ")
            'Behavior
            sb.Append(" behavior='" + CType(ms("Behavior"), String) + "'")
            'Direction
            sb.Append(" direction='" + CType(ms("Direction"), String) + "'")

            ' Stopping on mouse-over lets readers pause scrolling content.
            sb.Append(" loop='-1' border='0' onmouseover='this.stop()' onmouseout='this.start()'>")
        Catch ex As Exception
            Return ""
        End Try

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Must be paired with ShowRollBegin. Both use isEnabled, so a closing tag is emitted exactly
    ''' when an opening tag could be.
    ''' </summary>
    Public Function ShowRollEnd(ByVal ms As Hashtable) As String
        If isEnabled(ms) Then
            Return "</marquee>"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Scrolling is enabled only when the "Enabled" setting exists and converts to True. A value
    ''' that cannot be converted to a Boolean throws.
    ''' </summary>
    Private Function isEnabled(ByVal ms As Hashtable) As Boolean
        If ms("Enabled") Is Nothing Then
            Return False
        Else
            Dim visb As Boolean = CType(ms("Enabled"), Boolean)
            If Not visb Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Recursively climbs from c's parent to the first CDefault page above it. c itself is not
    ''' tested. Returns Nothing at the top of the tree.
    ''' </summary>
    Public Function GetDefault(ByVal c As Control) As CDefault

        Dim obj As Control = c.Parent
        If Not (obj Is Nothing) Then
            If TypeOf obj Is CDefault Then
                Return CType(obj, CDefault)
            Else
                Return GetDefault(obj)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Describes how long ago dt was. Dates more than 365 days old use the "DateTimeFormat"
    ''' resource with the date. Otherwise the largest unit that fits is chosen: months past 31 days,
    ''' then days, hours, minutes, then seconds. That phrase is inserted into "PassTimeFormat".
    ''' Example: three hours ago gives 0 days and 3 hours, so the "Hours" resource with [HOURS]=3 is
    ''' used.
    ''' </summary>
    Public Function ProcessPassTime(ByVal dt As DateTime) As String
        Dim addDays As Long = DateDiff(DateInterval.Day, dt, Now())
        Dim addMonths As Long = DateDiff(DateInterval.Month, dt, Now())
        Dim addSeconds As Long = DateDiff(DateInterval.Second, dt, Now())
        Dim addHours As Long = DateDiff(DateInterval.Hour, dt, Now())
        Dim addMins As Long = DateDiff(DateInterval.Minute, dt, Now())

        If Null.IsNull(dt) Then
            Return ""
        ElseIf addDays > 365 Then
            Return Localization.GetString("DateTimeFormat", GetSharedResourceFile()).Replace("[DATE]", dt.ToString())
        Else
            Dim str As String
            If addDays > 31 Then
                If addMonths = 1 Then
                    str = Localization.GetString("OneMonth", GetSharedResourceFile())
                Else
                    str = Localization.GetString("Months", GetSharedResourceFile()).Replace("[MONTHS]", addMonths.ToString())
                End If
            ElseIf addDays > 0 Then
                If addDays = 1 Then
                    str = Localization.GetString("OneDay", GetSharedResourceFile())
                Else
                    str = Localization.GetString("Days", GetSharedResourceFile()).Replace("[DAYS]", addDays.ToString())
                End If
            ElseIf addHours > 0 Then
                If addHours = 1 Then
                    str = Localization.GetString("OneHour", GetSharedResourceFile())
                Else
                    str = Localization.GetString("Hours", GetSharedResourceFile()).Replace("[HOURS]", addHours.ToString())
                End If
            ElseIf addMins > 0 Then
                If addMins = 1 Then
                    str = Localization.GetString("OneMinute", GetSharedResourceFile())
                Else
                    str = Localization.GetString("Minutes", GetSharedResourceFile()).Replace("[MINUTES]", addMins.ToString())
                End If
            ElseIf addSeconds >= 0 Then
                ' A difference of zero or one second both use the singular "OneSecond" wording.
                If addSeconds <= 1 Then
                    str = Localization.GetString("OneSecond", GetSharedResourceFile())
                Else
                    str = Localization.GetString("Seconds", GetSharedResourceFile()).Replace("[SECONDS]", addSeconds.ToString())
                End If
            End If

            Dim strTime As String = Localization.GetString("PassTimeFormat", GetSharedResourceFile()).Replace("[DATE]", str)
            Return strTime
        End If
    End Function

    ''' <summary>
    ''' Replaces each [key:format] token with dt formatted by that .NET format string. Example:
    ''' "[DATE:yyyy-MM-dd]" gives "2024-01-31" style text. The special format PASSTIME uses
    ''' ProcessPassTime instead. A DotNetNuke null date blanks the token. An invalid format throws,
    ''' the exception is swallowed, and that token is left as written.
    ''' </summary>
    Public Function ProcessDateByKey(ByVal key As String, ByVal strContent As String, ByVal dt As DateTime) As String
        Dim strResult As String = strContent
        Dim reg As Regex
        reg = New Regex("\[" + key + ":.+?\]")
        Dim mc As MatchCollection = reg.Matches(strResult)
        For Each m As Match In mc
            Try
                Dim sFormat As String = m.Value.Replace("[" + key + ":", "").Replace("]", "")
                If Not Null.IsNull(dt) Then
                    If sFormat = "PASSTIME" Then
                        strResult = strResult.Replace(m.Value, ProcessPassTime(dt))
                    Else
                        sFormat = dt.ToString(sFormat)
                    End If
                Else
                    sFormat = ""
                End If

                strResult = strResult.Replace(m.Value, sFormat)
            Catch ex As Exception
            End Try
        Next
        Return strResult
    End Function

    ''' <summary>
    ''' Takes the first category of the article whose Level is 0, skipping child categories. With
    ''' multi-language enabled, its title and description are switched to the current language. It
    ''' fills [TOPCATEGORYID], [TOPCATEGORYNAME], [TOPCATEGORY] (a link to the article list filtered
    ''' by that category) and [TOPCATEGORYLINK]. Tokens become empty when there is no top-level
    ''' category.
    ''' </summary>
    Public Function ProcessTopCategory(ByVal obj As DNNArticleInfo, ByVal template As String) As String
        Dim strResult As String = template
        Dim arc As New ArticleAssignedCategoriesController
        Dim cats As List(Of CategoryInfo) = arc.GetArticleCategoriesByArticleID(obj.ItemId)
        Dim isMultiLanguage As Boolean = EnableMultiLanguage(obj.ModuleId)
        Dim lang As String = CurrentLanguage()

        Dim rtnTop As String = ""
        Dim rtnTopLink As String = ""

        Dim topCat As CategoryInfo = Nothing
        For Each cat As CategoryInfo In cats
            If cat.Level > 0 Then
                Continue For
            End If
            If isMultiLanguage Then
                cat.Title = cat.GetTitle(lang)
                cat.Description = cat.GetDescription(lang)
            End If
            rtnTop += "<a href='" + NavigateURL(GetTabIDByModuleId(obj.ModuleId), "", "smid=" + obj.ModuleId.ToString(), "ArticleCategory=" + cat.ItemID.ToString()) + "'>" + cat.Title + "</a>"
            If cat.CategoryLink <> "" Then
                Dim href As String = cat.CategoryLink
                ' A numeric CategoryLink is treated as a page ID and turned into that page's URL.
                ' Any other value is used as the href as written.
                If IsNumeric(cat.CategoryLink) Then
                    href = NavigateURL(Int32.Parse(cat.CategoryLink))
                End If
                rtnTopLink += "<a href='" + href + "'>" + cat.Title + "</a>"
            End If
            topCat = cat
            ' Only one top-level category is used. Any later ones are ignored.
            Exit For
        Next

        If topCat IsNot Nothing Then
            strResult = strResult.Replace("[TOPCATEGORYID]", topCat.ItemID.ToString())
            strResult = strResult.Replace("[TOPCATEGORYNAME]", topCat.Title.ToString())
        Else
            strResult = strResult.Replace("[TOPCATEGORYID]", "")
            strResult = strResult.Replace("[TOPCATEGORYNAME]", "")
        End If

        strResult = strResult.Replace("[TOPCATEGORY]", rtnTop)
        strResult = strResult.Replace("[TOPCATEGORYLINK]", rtnTopLink)

        Return strResult
    End Function

    ''' <summary>
    ''' Loads the article by ID and applies the same top-category replacement.
    ''' </summary>
    Public Function ProcessTopCategory(ByVal articleid As Integer, ByVal template As String) As String
        Dim dnnad As New DNNArticleController
        Return ProcessTopCategory(dnnad.GetDNNArticleByItemID(articleid), template)
    End Function

    ''' <summary>
    ''' Replaces each [key:n] token with strField shortened to n characters plus "...". Before
    ''' shortening, the field is HTML-decoded and cleaned of markup; after shortening it is
    ''' HTML-encoded. Example: "[SUMMARY:50]" gives at most the first 50 characters. An empty field
    ''' leaves the tokens in place.
    ''' </summary>
    Public Function ProcessShortenByKey(ByVal key As String, ByVal strContent As String, ByVal strField As String) As String
        Dim strResult As String = strContent
        If strField <> "" Then
            Dim str As String = HtmlUtils.Clean(HttpUtility.HtmlDecode(strField), False)
            Dim reg As Regex
            reg = New Regex("\[" + key + ":\d+\]")
            Dim mc As MatchCollection = reg.Matches(strResult)
            For Each m As Match In mc
                Dim t As Integer = Int32.Parse(m.Value.Replace("[" + key + ":", "").Replace("]", ""))
                If Not Null.IsNull(t) Then
                    strResult = strResult.Replace(m.Value, HttpUtility.HtmlEncode(HtmlUtils.Shorten(str, t, "...")))
                End If
            Next
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Replaces tokens of the form [PROFILEIMAGE:type,width,a,b,imagetype] with an img tag. type
    ''' must be lowercase letters because the pattern is case-sensitive. width becomes the img width
    ''' attribute. The next two numbers are appended to the image source as the w and h query
    ''' values, and imagetype as it.
    ''' </summary>
    Public Function ProcessProfileImage(ByVal userid As Integer, ByVal portalid As Integer, ByVal Template As String) As String
        Dim strResult = Template
        Dim reg As New Regex("\[PROFILEIMAGE:[a-z]+,?\d*,?\d*,?\d*,?[a-z]*\]")
        Dim mc As MatchCollection = reg.Matches(strResult)
        For Each m As Match In mc
            'parse token
            Dim arrStr As String() = m.Value.Replace("[PROFILEIMAGE:", "").Replace("]", "").Split(",".ToCharArray())
            Dim strType As String = arrStr(0)
            Dim str As String
            Dim strWidth As String = ""
            Dim strHeight As String = ""
            Dim strThumbnail As String = ""
            Dim strImageType As String = ""
            If arrStr.Length > 1 Then
                strWidth = arrStr(1)
            End If
            If arrStr.Length > 2 Then
                strHeight = arrStr(2)
            End If
            If arrStr.Length > 3 Then
                strThumbnail = arrStr(3)
            End If
            If arrStr.Length > 4 Then
                strImageType = arrStr(4)
            End If

            Dim imgSrc As String = "~/desktopmodules/zldnnuserprofile/ProfileImage.ashx?userid=" + userid.ToString() + "&amp;portalid=" + portalid.ToString() + "&amp;t=" + strType
            ' A type of "dnn" sets the source to the [PROFILE:PHOTO] token for later
            ' environment-token replacement. Every other type points to the profile image handler
            ' with t=ralrora, which replaces the URL built just above.
            If strType <> "" And strType.ToLower = "dnn" Then
                imgSrc = "[PROFILE:PHOTO]"
            Else
                imgSrc = "~/desktopmodules/zldnnuserprofile/ProfileImage.ashx?userid=" + userid.ToString() + "&amp;portalid=" + portalid.ToString() + "&amp;t=ralrora"
            End If

            If strHeight <> "" Then
                imgSrc += "&amp;w=" + strHeight
            End If
            If strThumbnail <> "" Then
                imgSrc += "&amp;h=" + strThumbnail
            End If
            If strImageType <> "" Then
                imgSrc += "&amp;it=" + strImageType
            End If

            'assemble image result
            str = "<img src='" + Globals.ResolveUrl(imgSrc) + "' border='0'"
            If strWidth <> "" Then
                str += " width='" + strWidth + "'"
            End If
            str += " alt='profileimage'/>"

            strResult = strResult.Replace(m.Value, str)
        Next
        Return strResult
    End Function

    ''' <summary>
    ''' Builds a view URL for tabid with the extra "name=value" parameters. When the host setting
    ''' UseFriendlyUrls exists and is not "Y", the plain default.aspx URL is returned. Otherwise a
    ''' page name is made from Title and passed with the path to FriendlyUrl.
    ''' </summary>
    Public Function GetFriendlyViewURL(ByVal Title As String, ByVal portalid As Integer, ByVal tabid As Integer, ByVal ParamArray AdditionalParameters As String()) As String
        Dim tc As New TabController()
        Dim tab As TabInfo = tc.GetTab(tabid, portalid, False)
        Dim urlParams As String = String.Empty
        Dim options As RegexOptions
        Dim objTitle As String
        Dim path As String = "~/default.aspx?tabid=" & tab.TabID

        If AdditionalParameters IsNot Nothing Then
            For Each item As String In AdditionalParameters
                path += "&" & item
            Next
        End If
        If Globals.HostSettings.ContainsKey("UseFriendlyUrls") AndAlso Globals.HostSettings("UseFriendlyUrls").ToString() <> "Y" Then
            Return Globals.ResolveUrl(path)
        Else
            '准备用于获取友好链接的路径
            If Localization.GetEnabledLocales().Count > 1 AndAlso Localization.UseLanguageInUrl() Then
                Dim requestLocale As [String] = HttpContext.Current.Request("language")
                If requestLocale = "" Then
                    path += "&language=" + System.Threading.Thread.CurrentThread.CurrentCulture.Name
                Else
                    path += "&language=" + HttpUtility.UrlEncode(requestLocale)

                End If
            End If

            options = RegexOptions.IgnoreCase
            '获取Title
            objTitle = Title.Replace("'", String.Empty)
            ' Each replacement maps accented Latin letters to plain ASCII, for example "Café"
            ' becomes "Cafe", so the page name reads cleanly in a URL.
            objTitle = Regex.Replace(objTitle, "Ă|Ā|À|Á|Â|Ã|Ä|Å", "A")
            objTitle = Regex.Replace(objTitle, "ă|ā|à|á|â|ã|ä|å|ą", "a")
            objTitle = Regex.Replace(objTitle, "Æ", "AE")
            objTitle = Regex.Replace(objTitle, "æ", "ae")
            objTitle = Regex.Replace(objTitle, "ß", "ss")
            objTitle = Regex.Replace(objTitle, "Ç|Ć|Ĉ|Ċ|Č", "C")
            objTitle = Regex.Replace(objTitle, "ć|ĉ|ċ|č|ç", "c")
            objTitle = Regex.Replace(objTitle, "Ď|Đ", "D")
            objTitle = Regex.Replace(objTitle, "ď|đ", "d")
            objTitle = Regex.Replace(objTitle, "Ē|Ĕ|Ė|Ę|Ě|É|Ę|È|É|Ê|Ë", "E")
            objTitle = Regex.Replace(objTitle, "ē|ĕ|ė|ę|ě|ê|ë|è|é", "e")
            objTitle = Regex.Replace(objTitle, "Ĝ|Ğ|Ġ|Ģ|Ģ", "G")
            objTitle = Regex.Replace(objTitle, "ĝ|ğ|ġ|ģ|ģ", "g")
            objTitle = Regex.Replace(objTitle, "Ĥ|Ħ", "H")
            objTitle = Regex.Replace(objTitle, "ĥ|ħ", "h")
            objTitle = Regex.Replace(objTitle, "Ì|Í|Î|Ï|Ĩ|Ī|Ĭ|Į|İ|İ", "I")
            objTitle = Regex.Replace(objTitle, "ì|í|î|ï|ĩ|ī|ĭ|į", "i")
            objTitle = Regex.Replace(objTitle, "Ĳ", "IJ")
            objTitle = Regex.Replace(objTitle, "Ĵ", "J")
            objTitle = Regex.Replace(objTitle, "ĵ", "j")
            objTitle = Regex.Replace(objTitle, "Ķ", "K")
            objTitle = Regex.Replace(objTitle, "ķ", "k")
            objTitle = Regex.Replace(objTitle, "Ñ|Ñ", "N")
            objTitle = Regex.Replace(objTitle, "ñ", "n")
            objTitle = Regex.Replace(objTitle, "Ò|Ó|Ô|Õ|Ö|Ø|Ő", "O")
            objTitle = Regex.Replace(objTitle, "ò|ó|ô|õ|ö|ø|ő", "o")
            objTitle = Regex.Replace(objTitle, "Œ", "OE")
            objTitle = Regex.Replace(objTitle, "œ", "oe")
            objTitle = Regex.Replace(objTitle, "Ŕ|Ř|Ŗ|Ŕ", "R")
            objTitle = Regex.Replace(objTitle, "ř|ŗ|ŕ", "r")
            objTitle = Regex.Replace(objTitle, "Š|Ş|Ŝ|Ś", "S")
            objTitle = Regex.Replace(objTitle, "š|ş|ŝ|ś", "s")
            objTitle = Regex.Replace(objTitle, "Ť|Ţ", "T")
            objTitle = Regex.Replace(objTitle, "ť|ţ", "t")
            objTitle = Regex.Replace(objTitle, "Ų|Ű|Ů|Ŭ|Ū|Ũ|Ù|Ú|Û|Ü", "U")
            objTitle = Regex.Replace(objTitle, "ų|ű|ů|ŭ|ū|ũ|ú|û|ü|ù", "u")
            objTitle = Regex.Replace(objTitle, "Ŵ", "W")
            objTitle = Regex.Replace(objTitle, "ŵ", "w")
            objTitle = Regex.Replace(objTitle, "Ÿ|Ŷ|Ý", "Y")
            objTitle = Regex.Replace(objTitle, "ŷ|ÿ|ý", "y")
            objTitle = Regex.Replace(objTitle, "Ž|Ż|Ź", "Z")
            objTitle = Regex.Replace(objTitle, "ž|ż|ź", "z")
            ' Each run of characters outside the allowed set becomes one hyphen, matched ignoring
            ' case. Example: "Hello, World!" becomes "Hello-World-", then "Hello-World-.aspx"
            ' after the suffix, and finally "Hello-World.aspx" once the trailing hyphen is
            ' trimmed.
            objTitle = Regex.Replace(objTitle, "[^a-z0-9_-ĂăĀāÀÁÂÃÄÅàáâãäåąæÆßÇĆćĈĉĊċČčçĎďĐđĒēĔĕĖėĘęĚěÉêëĘÈÉÊËèéĜĝĞğĠġĢģĢģĤĥĦħÌÍÎÏĨĩĪīĬĭĮįİÌíîïìĲĴĵĶķÑÑÒÓÔÕÖŐØòóôõőöøñŒœŔřŘŗŖŕŔšŠşŞŝŜśŚťŤţŢųŲűŰůŮŭŬūŪũŨÙÚÛÜÙúûüùŵŴŸŷŶÝÿýžŽżŻźŹ]+", "-", options)
            objTitle = objTitle.Replace("---", "-")

            ' The name is cut to 100 characters before ".aspx" is added, which bounds the length
            ' of the page name.
            If objTitle.Length > 100 Then
                objTitle = objTitle.Substring(0, 100)
            End If

            '后缀名
            objTitle += ".aspx"
            If objTitle.EndsWith("-.aspx") Then objTitle = objTitle.Replace("-.aspx", ".aspx")

            urlParams = FriendlyUrl(tab, path, objTitle)

            Return urlParams
        End If
    End Function

    'ProcessNoBlock<key> title[/key]
    Public Function ProcessNoBlock(ByVal key As String, ByVal temp As String) As String
        ' Removes every [key]...[/key] block together with its content, then removes any unpaired
        ' marker left behind. Used when the block's condition is false.
        Dim strResult As String = temp

        Dim reg As Regex = New Regex("\[" + key + "\][\s\S]*?\[/" + key + "\]")
        Dim mc As MatchCollection = reg.Matches(strResult)
        For Each m As Match In mc
            strResult = strResult.Replace(m.Value, "")
        Next
        strResult = strResult.Replace("[" + key + "]", "").Replace("[/" + key + "]", "")

        Return strResult
    End Function

    'ProcessBlock<key> title[/key]
    Public Function ProcessBlock(ByVal key As String, ByVal temp As String) As String
        ' Counterpart of ProcessNoBlock: keeps the content and removes only the [key] and [/key]
        ' markers.
        Dim strResult As String = temp
        strResult = strResult.Replace("[" + key + "]", "").Replace("[/" + key + "]", "")
        Return strResult
    End Function

    ''' <summary>
    ''' Only runs when GetActiveSocialStatus finds a live module, meaning a return value above 0.
    ''' The optional social assembly is loaded by name, and its journal object is called late-bound,
    ''' so it is not a compile-time reference. AllowedUsers is the part of ReadRoles before the
    ''' first "|". ActiveSocialReplyKey must be valid Guid text, or the Guid constructor throws.
    ''' </summary>
    Public Sub AddtoASJ(ByVal PortalId As Integer, ByVal UserId As Integer, ByVal URL As String, ByVal Subject As String, ByVal Summary As String, ByVal Body As String, ByVal SecurityOption As Integer, ByVal ReadRoles As String, ByVal ActiveSocialReplyKey As String)

        Dim socialStatus As Integer = GetActiveSocialStatus(PortalId)
        If socialStatus > 0 Then
            Dim JournalAPI As Object
            Dim JournalAPIInstance As Object = Nothing
            Dim _assembly As System.Reflection.Assembly = System.Reflection.Assembly.Load("Active.Modules.Social")
            JournalAPI = Nothing

            JournalAPI = _assembly.CreateInstance("Active.Modules.Social.API.Journal")
            Dim AllowedUsers As String = String.Empty
            If Not String.IsNullOrEmpty(ReadRoles) AndAlso ReadRoles.Contains("|") Then
                AllowedUsers = ReadRoles.Substring(0, ReadRoles.IndexOf("|"))
            End If
            JournalAPI.AddProfileItem(New Guid(ActiveSocialReplyKey), UserId, URL, Subject, Summary, Body, SecurityOption, AllowedUsers)
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when the social assembly file is not in bin. Returns 0 when it is present but no
    ''' undeleted module with "Active Social" in its name sits on an undeleted page. Otherwise
    ''' returns the first such module's ID.
    ''' </summary>
    Public Function GetActiveSocialStatus(ByVal PortalId As Integer) As Integer
        If System.IO.File.Exists(System.Web.HttpContext.Current.Server.MapPath("~/bin/active.modules.social.dll")) Then
            Dim _moduleController As New ModuleController
            Dim _tabcontrol As New TabController
            Dim _tab As TabInfo = Nothing

            For Each _module As ModuleInfo In _moduleController.GetModules(PortalId)
                If _module.ModuleName.Contains("Active Social") And _module.IsDeleted = False Then
                    _tab = _tabcontrol.GetTab(_module.TabID, PortalId, False)
                    If _tab IsNot Nothing AndAlso _tab.IsDeleted = False Then
                        Return _module.ModuleID
                    End If
                End If
            Next
            Return 0
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Collects the users of every role in the semicolon-separated Roles list. Unapproved users and
    ''' users without an email are skipped. Users are deduplicated by email, so someone in two
    ''' roles, or two accounts sharing an address, appears once, and the first user found is kept.
    ''' </summary>
    Public Function Recipients(ByVal portalid As Integer, ByVal Roles As String) As List(Of UserInfo)
        Dim recipientList As New List(Of UserInfo)
        Dim Cc As String = ""

        Dim arr As String() = Roles.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        Dim hasEmail As New List(Of String)
        Dim roleController As New Security.Roles.RoleController
        For Each role As String In arr
            Dim userList As ArrayList = roleController.GetUsersByRoleName(portalid, role)
            For Each user As UserInfo In userList
                If user.Membership.Approved = False OrElse user.Email = String.Empty Then Continue For
                If Not hasEmail.Contains(user.Email) Then
                    hasEmail.Add(user.Email)
                    Cc += user.Email + ";"
                    recipientList.Add(user)
                End If
            Next
        Next
        Return recipientList
    End Function

    ''' <summary>
    ''' The page must be a CDefault, or the cast throws. The stylesheet ID comes from the module
    ''' path through CreateValidID, so every call registers the stylesheet under the same ID.
    ''' </summary>
    Public Sub IncludeDNNArticleCSS(ByVal page As System.Web.UI.Page)
        Dim _page As CDefault = CType(page, CDefault)

        Dim strID As String = Globals.CreateValidID(Globals.ApplicationPath + "/DesktopModules/DNNArticle")

        _page.AddStyleSheet(strID, Globals.ApplicationPath + "/DesktopModules/DNNArticle/module.css", True)
    End Sub

    ''' <summary>
    ''' Registers a per-module stylesheet served by GetCSS.ashx, with the CSS path, module ID and
    ''' portal ID in the query string. The ID is ClientID plus "_css". Nothing is added when CSSPath
    ''' is empty.
    ''' </summary>
    Public Sub AddCSS(ByVal page As System.Web.UI.Page, ByVal ClientID As String, ByVal CSSPath As String, ByVal ModuleID As Integer, ByVal PortalID As Integer)

        Dim _page As CDefault = CType(page, CDefault)

        If CSSPath <> "" Then
            Dim CSSFileURL As String = "~/desktopmodules/DNNArticle/GetCSS.ashx?CP=" + CSSPath + "&smid=" + ModuleID.ToString() + "&" & _
                "portalid=" + PortalID.ToString()

            _page.AddStyleSheet(ClientID + "_css", Globals.ResolveUrl(CSSFileURL), True)
        End If
    End Sub

    ''' <summary>
    ''' When the wrapper has remote storage enabled, uploads the local file under
    ''' "folder/userid/name", with spaces turned into underscores. The folder is the user ID rounded
    ''' down to hundreds: user 1234 gives "1200/1234/name". The method then points objinfo.URL at
    ''' the bucket, deletes the local file and removes its DotNetNuke file record.
    ''' </summary>
    Public Sub SaveToS3(ByVal objinfo As DNNArticleFileInfo, ByVal portalid As Integer, ByVal HomeDirectory As String, ByVal createdbyuser As Integer, ByVal _wrapper As S3Wrapper)
        Dim FilePath As String = HttpContext.Current.Server.MapPath(HomeDirectory + objinfo.URL)

        Try
            If _wrapper.EnableS3 Then
                Dim FileName As String = Path.GetFileName(FilePath)
                Dim folder As String = CStr(Int(createdbyuser / 100) * 100)
                FileName = folder.ToString + "/" + createdbyuser.ToString + "/" + FileName
                FileName = FileName.Replace(" ", "_")
                _wrapper.SaveFile(FilePath, FileName)
                ' The old relative URL is kept so the DotNetNuke file record can still be found
                ' after objinfo.URL has been rewritten.
                Dim TempURL As String = objinfo.URL
                objinfo.URL = "http://s3.amazonaws.com/" & _wrapper.Bucket & "/" & FileName
                IO.File.Delete(FilePath)
                DeleteFromDNN(portalid, TempURL)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Splits mediapath at its last "/" into folder and file name before deleting the file record.
    ''' Example: "Images/a.jpg" gives folder "Images" and file "a.jpg". A path with no slash uses
    ''' folder "".
    ''' </summary>
    Public Sub DeleteFromDNN(ByVal portalid As Integer, ByVal mediapath As String)
        Dim objFileCtrl As New FileController
        Dim DirPath As String
        Dim FileName As String
        Dim i As Integer = mediapath.LastIndexOf("/")
        If i < 0 Then
            DirPath = ""
            FileName = mediapath
        Else
            DirPath = mediapath.Substring(0, i)
            FileName = mediapath.Substring(i + 1)
        End If
        objFileCtrl.DeleteFile(portalid, FileName, DirPath)
    End Sub

    ''' <summary>
    ''' Resolves the user's photo URL through the [Profile:Photo] environment token. The built-in
    ''' no_avatar image is used when the user ID is null, the result is empty, or the result starts
    ''' with "*". Each [USERPHOTO:w,h] token becomes an img tag. Example: "[USERPHOTO:48,48]" sets
    ''' width and height to 48. A token with no numbers, such as "[USERPHOTO:]", is removed.
    ''' </summary>
    Public Function ProcessUserPhoto(ByVal UserId As Integer, ByVal Portalid As Integer, ByVal strContent As String) As String
        Dim strResult As String = strContent
        Dim avatar As String = Globals.ResolveUrl("~/desktopmodules/dnnarticle/images/no_avatar.gif")
        If Not Null.IsNull(UserId) Then
            avatar = ProcessEnvironmentTokens("[Profile:Photo]", Portalid, UserId)
            If Not String.IsNullOrEmpty(avatar) Then
                If avatar.StartsWith("*") Then
                    avatar = Globals.ResolveUrl("~/desktopmodules/dnnarticle/images/no_avatar.gif")
                End If
            Else
                avatar = Globals.ResolveUrl("~/desktopmodules/dnnarticle/images/no_avatar.gif")
            End If
        End If

        Dim reg As Regex
        reg = New Regex("\[USERPHOTO:\d*,?\d*\]")
        Dim mc As MatchCollection = reg.Matches(strResult)
        For Each m As Match In mc
            If String.IsNullOrEmpty(avatar) Then
                strResult = strResult.Replace(m.Value, "")
            Else
                Dim s As String = m.Value.Replace("[USERPHOTO:", "").Replace("]", "")
                Dim ss As String = ""

                If Not String.IsNullOrEmpty(s) Then
                    Dim arr As String() = s.Split(",".ToCharArray(), StringSplitOptions.None)
                    Dim widthstr As String
                    Dim heightstr As String = ""
                    widthstr = arr(0)
                    If arr.Length > 1 Then
                        heightstr = arr(1)
                    End If

                    ss = "<img src='" & avatar + ""
                    ss += "' "
                    If Not String.IsNullOrEmpty(widthstr) Then
                        ss += " width='" + widthstr + "' "
                    End If
                    If Not String.IsNullOrEmpty(heightstr) Then
                        ss += " height='" + heightstr + "' "
                    End If
                    ss += " border='0' alt='profile photo' />"
                End If
                strResult = strResult.Replace(m.Value, ss)
            End If
        Next
        Return strResult
    End Function

    ''' <summary>
    ''' When the user exists, tokens are replaced with the SystemMessages scope and that user
    ''' attached, so profile tokens resolve. Otherwise only the Configuration scope is used.
    ''' </summary>
    Public Function ProcessEnvironmentTokens(ByVal Template As String, ByVal PortalId As Integer, ByVal userid As Integer) As String
        Dim strResult As String = Template
        Dim objectTokenReplace As TokenReplace
        Dim user As UserInfo = (New UserController).GetUser(PortalId, userid)
        If user IsNot Nothing Then
            objectTokenReplace = New TokenReplace(Scope.SystemMessages)
            objectTokenReplace.User = user
        Else
            objectTokenReplace = New TokenReplace(Scope.Configuration)
        End If

        strResult = objectTokenReplace.ReplaceEnvironmentTokens(strResult)
        Return strResult
    End Function

End Module
