Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports DnnSite.Tests
Imports Xunit

' The tests share the console module's rights and the mail folder, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The steps the workflow tests take through the site, and what they read back from its database.</summary>
Friend Module Workflow

    Public Function Int(ByVal sql As String, ByVal ParamArray values As Object()) As Integer
        Return Convert.ToInt32(SiteClient.Sql(sql, values))
    End Function

    ''' <summary>The page and the module of the workflow console.</summary>
    Public ReadOnly Console As Integer() = SiteClient.PageOf("Pelviza.ModuleWorkflows.ModuleWorkflow")

    Public Function RoleId(ByVal name As String) As Integer
        Return Int("SELECT RoleID FROM Roles WHERE RoleName = @p0", name)
    End Function

    Private _RightsGiven As Boolean

    ''' <summary>
    ''' The role Workflow Approvers (admin in it; named to sort after the seeded roles, which other
    ''' parts' tests list by position) and the rights of the console module, given on its settings
    ''' page: Submit to Subscribers (the user "user"), Aprove to Workflow Approvers. Wrapping passes
    ''' them on.
    ''' </summary>
    Public Sub GiveRights()
        If _RightsGiven Then
            Exit Sub
        End If
        If Int("SELECT COUNT(*) FROM Roles WHERE RoleName = 'Workflow Approvers'") = 0 Then
            SiteClient.Sql("INSERT INTO Roles (PortalID, RoleName, Description) VALUES (0, 'Workflow Approvers', 'Approve changes')")
            SiteClient.Sql("INSERT INTO UserRoles (UserID, RoleID) SELECT UserID, @p0 FROM Users WHERE Username = 'admin'", RoleId("Workflow Approvers"))
        End If
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        host.Get("/Default.aspx?tabid=" & Console(0) & "&ctl=Module&ModuleId=" & Console(1))
        host.Submit("cmdUpdate", New Dictionary(Of String, String) From {
            {"PermissionSUBMIT_" & RoleId("Subscribers"), "on"}, {"PermissionAPROVE_" & RoleId("Workflow Approvers"), "on"}}, False)
        _RightsGiven = True
    End Sub

    ''' <summary>A page of its own holding a DNN HTML module with the text; gives the page and the module.</summary>
    Public Function NewHtmlModule(ByVal title As String, ByVal text As String) As Integer()
        Dim page As Integer() = NewModule("Text/HTML", title)
        SiteClient.Sql("INSERT INTO HtmlText (ModuleID, DesktopHtml, CreatedByUser, CreatedDate) VALUES (@p0, @p1, 1, NOW())", page(1), text)
        Return page
    End Function

    ''' <summary>A page of its own holding a new module of a definition; gives the page and the module.</summary>
    Public Function NewModule(ByVal definition As String, ByVal title As String) As Integer()
        Dim tab As Integer = Int("INSERT INTO Tabs (PortalID, TabName, TabOrder) VALUES (0, @p0, 100); SELECT LAST_INSERT_ID()", title & " " & Guid.NewGuid().ToString("N").Substring(0, 6))
        Dim moduleId As Integer = Int("INSERT INTO Modules (ModuleDefID, PortalID) SELECT ModuleDefID, 0 FROM ModuleDefinitions WHERE FriendlyName = @p0; SELECT LAST_INSERT_ID()", definition)
        SiteClient.Sql("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@p0, @p1, @p2, 'ContentPane', 1)", tab, moduleId, title)
        Return New Integer() {tab, moduleId}
    End Function

    ''' <summary>Turns flags of a wrapper's settings on (or off, with Nothing), on its settings page.</summary>
    Public Sub SetWrapper(ByVal host As SiteClient, ByVal page As Integer(), ByVal ParamArray flags As String())
        host.Get("/Default.aspx?tabid=" & page(0) & "&ctl=Module&ModuleId=" & page(1))
        host.Submit("cmdUpdate", flags.ToDictionary(Function(f) "ModuleSettings$" & f, Function(f) "on"), False)
    End Sub

    ''' <summary>The blog list's page and module, where categories are added and blogs created.</summary>
    Public ReadOnly BlogList As Integer() = SiteClient.PageOf("Blog List")

    ''' <summary>A new category of the blog module (the categories module of the tests), by its name; gives its id.</summary>
    Public Function NewCategory(ByVal name As String) As Integer
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        host.Get(PageUrl(BlogList(0)))
        Dim p As String = "ctr" & BlogList(1) & "$BlogList$"
        host.Submit(p & "cmdAddCategory", New Dictionary(Of String, String) From {{p & "txtCategory", name}}, False)
        Return Int("SELECT MAX(CatID) FROM Blog_Categories WHERE Category = @p0", name)
    End Function

    ''' <summary>The signed-in user has a blog (made on the blog list when he has none).</summary>
    Public Sub HaveBlog(ByVal c As SiteClient, ByVal title As String)
        c.Get(PageUrl(BlogList(0)))
        Dim p As String = "ctr" & BlogList(1) & "$BlogList$"
        If c.Html.Contains(p & "cmdCreate") Then
            c.Submit(p & "cmdCreate", New Dictionary(Of String, String) From {{p & "txtTitle", title}}, False)
        End If
    End Sub

    ''' <summary>The console's categories module is the blog's (wrappers without one of their own take it), set on its general settings.</summary>
    Public Sub UseBlogCategories(ByVal host As SiteClient)
        host.Get("/Default.aspx?tabid=" & Console(0) & "&mid=" & Console(1) & "&ctl=GeneralSettings")
        Dim p As String = "ctr" & Console(1) & "$GeneralSettings$"
        host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "ctlCategoryModule$cboModules", BlogList(1).ToString}}, False)
    End Sub

    ''' <summary>The footer of a wrapper's edit control (key and query of its items) gives the content a category.</summary>
    Public Sub ChooseCategory(ByVal c As SiteClient, ByVal editUrl As String, ByVal moduleId As Integer, ByVal category As Integer)
        c.Get(editUrl)
        Dim p As String = "ctr" & moduleId & "$ModuleWrapper$ctlWrapperFooter$ctlCatSelect$"
        c.Submit(p & "btnAjouterCategorie", New Dictionary(Of String, String) From {{p & "lbCategories", category.ToString}})
        c.Submit(p & "lnkSaveCategories", Nothing, False)
    End Sub

    ''' <summary>Picks related contents (modules' contents, in order) on the related-contents control at the address, and saves.</summary>
    Public Sub PickRelated(ByVal c As SiteClient, ByVal address As String, ByVal moduleId As Integer, ByVal ParamArray related As Integer())
        c.Get(address)
        Dim p As String = "ctr" & moduleId & "$EditRelatedContents$ctlContents$"
        For Each other As Integer In related
            c.Submit(p & "ctlModuleSelector$cboModules", New Dictionary(Of String, String) From {{p & "ctlModuleSelector$cboModules", other.ToString}}, False)
            Dim value As String = Regex.Match(c.Html, "<option value=""(" & other & ";[^""]*)""").Groups(1).Value
            c.Submit(p & "ctlSelectedContents$cmdAdd", New Dictionary(Of String, String) From {{p & "ctlSelectedContents$lstAvailable", value}})
        Next
        c.Submit("ctr" & moduleId & "$EditRelatedContents$cmdSave", Nothing, False)
    End Sub

    Public Function PageUrl(ByVal tab As Integer, Optional ByVal displayStatus As String = Nothing) As String
        Return "/Default.aspx?tabid=" & tab & If(displayStatus Is Nothing, "", "&DisplayStatus=" & displayStatus)
    End Function

    ''' <summary>The console wraps a module of the portal.</summary>
    Public Sub Wrap(ByVal host As SiteClient, ByVal moduleId As Integer)
        host.Get(PageUrl(Console(0)))
        Dim prefix As String = "ctr" & Console(1) & "$EditContent$"
        host.Submit(prefix & "cmdProcess", New Dictionary(Of String, String) From {{prefix & "ctlModuleSelector$cboModules", moduleId.ToString}}, False)
    End Sub

    ''' <summary>The names of a wrapper's toolbar fields and buttons start with this.</summary>
    Public Function Toolbar(ByVal moduleId As Integer) As String
        Return "ctr" & moduleId & "$ModuleWrapper$ctlWorkFlowControl$ctlModeration$"
    End Function

    ''' <summary>Takes a step of a module's toolbar, with a comment.</summary>
    Public Sub TakeStep(ByVal c As SiteClient, ByVal moduleId As Integer, ByVal button As String, Optional ByVal comment As String = "")
        c.Submit(Toolbar(moduleId) & button, New Dictionary(Of String, String) From {{Toolbar(moduleId) & "txtComment", comment}}, False)
    End Sub

    ''' <summary>The draft copy of a module, or -1.</summary>
    Public Function DraftOf(ByVal moduleId As Integer) As Integer
        Return Int("SELECT IFNULL(MAX(ModuleIDCopy), -1) FROM MwLinkModules WHERE ModuleIDOrigin = @p0 AND LinkTypeID = 1", moduleId)
    End Function

    ''' <summary>The statuses a module went through, oldest first.</summary>
    Public Function History(ByVal moduleId As Integer) As String
        Return Convert.ToString(SiteClient.Sql("SELECT GROUP_CONCAT(StatusID ORDER BY HistoryId SEPARATOR ',') FROM MwModuleHistory WHERE ModuleID = @p0", moduleId))
    End Function

    ''' <summary>Saves a module's text with the HTML module's edit control (inside its wrapper when it has one).</summary>
    Public Sub EditText(ByVal c As SiteClient, ByVal tab As Integer, ByVal moduleId As Integer, ByVal text As String)
        c.Get("/Default.aspx?tabid=" & tab & "&ctl=Edit&mid=" & moduleId)
        Dim field As String = Regex.Match(c.Html, "name=""([^""]*txtDesktopHTML)""").Groups(1).Value
        c.Submit(field.Replace("txtDesktopHTML", "cmdUpdate"), New Dictionary(Of String, String) From {{field, text}}, False)
    End Sub

    ''' <summary>Posts the form back to a control with an event argument (an action of the action menu).</summary>
    Public Sub PostBack(ByVal c As SiteClient, ByVal target As String, ByVal argument As String)
        Dim fields As Dictionary(Of String, String) = SiteClient.FormFields(c.Html)
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = argument
        Dim body As String = String.Join("&", fields.Select(Function(f) HttpUtility.UrlEncode(f.Key) & "=" & HttpUtility.UrlEncode(f.Value)))
        c.Post(c.Url, "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(body))
    End Sub

    Private ReadOnly MailFolder As String = Path.Combine(SiteClient.SiteDir, "mail")

    Public Function MailFiles() As HashSet(Of String)
        Return If(Directory.Exists(MailFolder), New HashSet(Of String)(Directory.GetFiles(MailFolder, "*.eml")), New HashSet(Of String))
    End Function

    ''' <summary>The recipients of the mails written since the files of before.</summary>
    Public Function MailedTo(ByVal before As HashSet(Of String)) As List(Of String)
        Return MailFiles().Where(Function(f) Not before.Contains(f)).Select(Function(f) Regex.Match(File.ReadAllText(f), "^To: (.*)$", RegexOptions.Multiline).Groups(1).Value.Trim()).OrderBy(Function(t) t).ToList()
    End Function

End Module
