' Imports articles into this module from an XML file in the portal's file system. An import
' template says which node holds the items and which child elements map to the article fields. On
' first load the folder, template and category lists are filled, then the file list is built from
' the selected template and folder; changing either dropdown rebuilds the file list. On import,
' the chosen file is parsed, the template is reloaded into _myTemp, the item nodes are located,
' and each one becomes a new article, optionally linked to the selected category.
Imports System.Data
Imports System.Xml
Imports System.IO
Imports System.Web.HttpContext
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Skins
Imports DotNetNuke.UI.Skins.Controls


Partial Public MustInherit Class ImportFromCoreAnnouncements
    Inherits Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' Template shared by ImportCoreModule, which sets it, and ImportArticles, which reads every
    ''' field name from it. It must be set before ImportArticles runs.
    ''' </summary>
    Private _myTemp As ImportTemplate

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then
                ' The placeholder is inserted first so it stays at index 0, above the folder
                ' entries added below.
                cboFolders.Items.Insert(0, New ListItem("<" + Localization.GetString("None_Specified") + ">", "-"))
                Dim foldernames As ArrayList
                foldernames = Common.Utilities.FileSystemUtils.GetFoldersByUser(PortalId, False, False, "READ, WRITE")
                Dim myFolder As Services.FileSystem.FolderInfo
                Dim myListitem As ListItem
                For Each myFolder In foldernames
                    myListitem = New ListItem
                    ' The portal root folder has an empty path, so it is shown with a localized
                    ' Root label while its value stays empty.
                    If myFolder.FolderPath = Null.NullString Then
                        myListitem.Text = Localization.GetString("Root", LocalResourceFile)
                    Else
                        myListitem.Text = myFolder.FolderPath
                    End If
                    myListitem.Value = myFolder.FolderPath
                    cboFolders.Items.Add(myListitem)
                Next
                ' Order matters here: LoadXML needs the folder list filled and a selected
                ' template, which LoadFiles provides.
                LoadFiles()
                BindCatalog()
                LoadXML()
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

#Region " Private Members "

    Private Function ImportModule(ByVal FileName As String) As String
        Dim content As String
        Dim msg As String = ""
        Dim objStreamReader As StreamReader
        ' FileName is relative to the portal home directory; cmdImport_Click builds it from the
        ' folder path and the file name.
        objStreamReader = File.OpenText(PortalSettings.HomeDirectoryMapPath & FileName)
        content = objStreamReader.ReadToEnd()
        objStreamReader.Close()

        ' validate the xml file
        Dim xmlDoc As New XmlDocument
        ' With no resolver, external entities and DTDs referenced by the file are not fetched.
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.LoadXml(content)
        Catch
            msg = Localization.GetString("NotValidXml", LocalResourceFile)
        End Try
        ' If parsing failed, msg is not empty and the else branch replaces NotValidXml with
        ' NotCorrectType, so that is the text returned for unparsable files. Errors during the
        ' import itself return the exception message instead.
        If msg = "" Then
            ' load the information into the database
            Try
                ImportCoreModule(xmlDoc.DocumentElement.InnerXml)
                msg = Localization.GetString("Success", LocalResourceFile)
            Catch ex As Exception
                msg = ex.Message
            End Try
        Else
            msg = Localization.GetString("NotCorrectType", LocalResourceFile)
        End If

        Return msg
    End Function
    Private Sub ImportCoreModule(ByVal content As String)

        ' The template is read again from the current dropdown value rather than reused from
        ' LoadXML, so the import follows the selection at click time.
        Dim strXmlFile As String = pubModule.ReadFromTextFile(cboTemplate.SelectedValue)
        Dim Temp As ImportTemplate = ImportTemplate.LoadTemplate(strXmlFile)
        _myTemp = Temp
        Dim xmlMod As XmlNode = Globals.GetContent(content, Temp.RootName)

        ' A plain node name means the items sit directly under the root node. A slash-separated
        ' path is walked level by level by ImportFromNode.
        If Temp.ItemNodeName.IndexOf("/") < 0 Then
            ImportArticles(xmlMod, Temp.ItemNodeName)
        Else
            Dim mystrs As String() = Temp.ItemNodeName.Split("/".ToCharArray)
            ImportFromNode(xmlMod, mystrs, 0)
        End If
    End Sub
    Private Sub ImportFromNode(ByVal rootNode As Xml.XmlNode, ByVal sNodes As String(), ByVal idx As Integer)
        For Each ChildNode As Xml.XmlNode In rootNode.SelectNodes(sNodes(idx))
            ' The last segment names the items and the one before it names their parent. For
            ' "channel/item", idx 0 is already Length - 2, so each channel node goes to
            ' ImportArticles with "item". For "a/b/c", the method recurses once into each a node,
            ' then imports the c items under each b.
            If idx = (sNodes.Length - 2) Then
                ImportArticles(ChildNode, sNodes(idx + 1))
            Else
                ImportFromNode(ChildNode, sNodes, idx + 1)
            End If
        Next

    End Sub
    Private Sub ImportArticles(ByVal xmlArticles As Xml.XmlNode, ByVal NodeName As String)
        Dim objDNNArticle As New DNNArticleController
        For Each xmlArticle As Xml.XmlNode In xmlArticles.SelectNodes(NodeName)

            Dim obj As New DNNArticleInfo
            obj.ModuleId = ModuleId
            ' An empty field name in the template leaves that property at its default instead of
            ' reading it.
            If _myTemp.TitleField <> "" Then
                obj.Title = xmlArticle.Item(_myTemp.TitleField).InnerText
            End If
            If _myTemp.ContentField <> "" Then
                obj.Content = xmlArticle.Item(_myTemp.ContentField).InnerText
            End If
            If _myTemp.SummaryField <> "" Then
                obj.Description = xmlArticle.Item(_myTemp.SummaryField).InnerText
            End If
            If _myTemp.ImageURLField <> "" Then

                ' The image URL and both dates are read inside Try blocks. A missing element or an
                ' unparsable value leaves the property unset and the import continues. Date.Parse
                ' uses the current culture.
                Try
                    obj.URL = xmlArticle.Item(_myTemp.ImageURLField).InnerText
                    If obj.URL <> "" AndAlso obj.URL.StartsWith(PortalSettings.HomeDirectory) Then
                        ' Strips the portal home prefix so the stored URL is relative. With a
                        ' HomeDirectory of /Portals/0/, the URL /Portals/0/images/a.jpg becomes
                        ' images/a.jpg. URLs outside the home directory are kept unchanged.
                        obj.URL = obj.URL.Substring(PortalSettings.HomeDirectory.Length, obj.URL.Length - PortalSettings.HomeDirectory.Length)
                    End If
                Catch ex As Exception
                End Try
            End If
            If _myTemp.ExpireDateField <> "" Then
                Try
                    obj.ExpireDate = Date.Parse(xmlArticle.Item(_myTemp.ExpireDateField).InnerText)
                Catch ex As Exception
                End Try
            End If
            If _myTemp.PublishDateField <> "" Then

                Try
                    obj.PublishDate = Date.Parse(xmlArticle.Item(_myTemp.PublishDateField).InnerText)
                Catch ex As Exception
                End Try
            End If
            If _myTemp.RelatedURLField <> "" Then
                obj.ReleatedURL = xmlArticle.Item(_myTemp.RelatedURLField).InnerText
                If obj.ReleatedURL <> "" AndAlso obj.ReleatedURL.StartsWith(PortalSettings.HomeDirectory) Then
                    obj.ReleatedURL = obj.ReleatedURL.Substring(PortalSettings.HomeDirectory.Length, obj.ReleatedURL.Length - PortalSettings.HomeDirectory.Length)
                End If
            End If

            ' The creator id from the XML is kept only when it parses as an integer and names a
            ' user in this portal. Every other case falls back to the importing user.
            If _myTemp.CreatedByUser <> "" Then
                If xmlArticle.Item(_myTemp.CreatedByUser) IsNot Nothing Then
                    Try
                        Dim userid As Integer = Integer.Parse(xmlArticle.Item(_myTemp.CreatedByUser).InnerText)
                        If Not DotNetNuke.Entities.Users.UserController.GetUser(PortalId, userid, True) Is Nothing Then
                            obj.CreatedByUser = userid
                        Else
                            obj.CreatedByUser = UserId
                        End If
                    Catch ex As Exception
                        obj.CreatedByUser = UserId
                    End Try
                Else
                    obj.CreatedByUser = UserId
                End If
            Else
                obj.CreatedByUser = UserId
            End If

            ' Every imported article is recorded as created and approved now by the importing
            ' user, with its approved flag taken from the checkbox.
            obj.CreatedDate = Now()
            obj.ApprovedByUser = UserId
            obj.ApprovedDate = Now()
            obj.IsApproved = chkApproved.Checked
            Dim articleid As Integer = objDNNArticle.AddDNNArticle(obj)
            ' The id returned by AddDNNArticle links the new article to the chosen category. The
            ' value -1 skips the link.
            If cboCatalog.SelectedValue <> "-1" Then

                Dim objArticleAssignedCatalogController As New ArticleAssignedCategoriesController
                Dim objArticleAssignedCatalog As New ArticleAssignedCategoriesInfo
                objArticleAssignedCatalog.ArticleID = articleid
                objArticleAssignedCatalog.CategoryID = Integer.Parse(cboCatalog.SelectedValue)
                objArticleAssignedCatalogController.AddDNNArticleCategories(objArticleAssignedCatalog)

            End If
        Next

    End Sub
    Private Sub BindCatalog()
        Dim arrCatalog As ArrayList
        Dim objCatalogController As New CategoryController
        arrCatalog = objCatalogController.GetByModules(ModuleId, True, True)
        ' Items are bound with ItemID as their value, which ImportArticles parses as the category
        ' id.
        cboCatalog.DataValueField = "ItemID"
        cboCatalog.DataTextField = "Title"
        cboCatalog.DataSource = arrCatalog
        cboCatalog.DataBind()
    End Sub
    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        Try
            If Not cboFiles.SelectedItem Is Nothing Then
                ' Joins the selected folder value and the file name into the home-relative path
                ' that ImportModule expects.
                Dim file As String = cboFolders.SelectedValue + cboFiles.SelectedItem.Value
                Dim msg As String = ImportModule(file)
                Skin.AddModuleMessage(Me, msg, ModuleMessage.ModuleMessageType.GreenSuccess)
            Else
                Skin.AddModuleMessage(Me, "Please specify the file to import", ModuleMessage.ModuleMessageType.RedError)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub LoadFiles()
        ' Templates are the *.xml files in the module's ImportTemplates folder. Each item's value
        ' is the file's full physical path, which ImportCoreModule and LoadXML read.
        Dim dir As New DirectoryInfo(Request.MapPath(ModulePath + "ImportTemplates/"))
        Dim arr As FileInfo() = dir.GetFiles("*.xml")

        cboTemplate.DataTextField = "Name"
        cboTemplate.DataValueField = "FullName"
        cboTemplate.DataSource = arr
        cboTemplate.DataBind()
        ' Selecting the first template gives LoadXML a template to use on first load.
        If cboTemplate.Items.Count > 0 Then
            cboTemplate.Items(0).Selected = True
        End If
    End Sub

    Private Sub LoadXML()
        If cboTemplate.SelectedItem IsNot Nothing Then
            Dim strXmlFile As String = pubModule.ReadFromTextFile(cboTemplate.SelectedValue)
            Dim Temp As ImportTemplate = ImportTemplate.LoadTemplate(strXmlFile)
            _myTemp = Temp
            cboFiles.Items.Clear()
            Dim items As ArrayList = Globals.GetFileList(PortalId, "xml", False, cboFolders.SelectedItem.Value)
            For Each objItem As Common.FileItem In items
                ' Only files whose name contains "content." followed by the template's FileName
                ' are offered.
                If objItem.Text.IndexOf("content." + Temp.FileName) <> -1 Then
                    cboFiles.Items.Add(objItem.Text)
                End If
            Next
        End If
    End Sub
    Protected Sub cboTemplate_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTemplate.SelectedIndexChanged
        LoadXML()
    End Sub
    Private Sub cboFolders_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFolders.SelectedIndexChanged
        LoadXML()
    End Sub

#End Region

End Class
