' Holds article search criteria and renders article-related content as ASP.NET controls for a DNN
' module. ArticleListTokenProcessor turns a subclass's GetDataSource list into a panel, using a
' DataList or a Repeater. Each article in that list is rendered through TokenProcessor with a
' display template. AttachmentTokenProcess loads an article's attached files and filters them by
' role. It builds per-file controls by splitting a template around three tokens, and its
' ItemCommand handler sends the chosen file to the browser. Display options come from a settings
' Hashtable, with defaults when a key is missing or empty, and the handlers must be attached
' before DataBind so per-item rendering runs.
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Search
Imports System.IO
Imports System.Web.HttpContext
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Tokens
Imports DotNetNuke.Services.Localization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
''' <summary>
''' Filter criteria bag; Null.NullInteger and Null.NullDate mark a criterion as unset, and the
''' defaults ask for approved, active articles of any featured state.
''' </summary>
Public Class SearchCondition
    Private _portalid As Integer = Null.NullInteger
    Private _modules As String = ""
    ''' <summary>
    ''' Categories are kept as strings here, while ExcludeCategories holds integers.
    ''' </summary>
    Private _categories As New List(Of String)
    Private _recent As Integer = Null.NullInteger
    Private _BeginDate As Date = Null.NullDate
    Private _EndDate As Date = Null.NullDate
    Private _ApprovedType As ApprovedDisplayType = ApprovedDisplayType.ApprovedOnly
    Private _featuredType As FeaturedDisplayType = FeaturedDisplayType.All
    Private _activeType As DisplayType = DisplayType.ActivedOnly
    Private _CreatedByUserID As Integer = Null.NullInteger
    Private _SearchKey As String = ""
    Private _language As String = ""
    Private _tags As New List(Of String)
    Private _CreatedByUsers As New List(Of Integer)
    Private _relatedEntryIDs As New List(Of Integer)
    Private _ExcludeCategories As New List(Of Integer)
    Private _relatedArticleid As Integer = Null.NullInteger

    Public Property portalid() As Integer
        Get
            Return _portalid
        End Get
        Set(ByVal value As Integer)
            _portalid = value
        End Set
    End Property


    Public Property modules() As String
        Get
            Return _modules
        End Get
        Set(ByVal value As String)
            _modules = value
        End Set
    End Property


    ''' <summary>
    ''' Read-only: the same list instance is returned on every call, so callers add to it in place
    ''' rather than replacing it; this holds for all the list properties below.
    ''' </summary>
    Public ReadOnly Property categories() As List(Of String)
        Get
            Return _categories
        End Get
    End Property

    Public Property recent() As Integer
        Get
            Return _recent
        End Get
        Set(ByVal value As Integer)
            _recent = value
        End Set
    End Property

    Public Property BeginDate() As Date
        Get
            Return _BeginDate
        End Get
        Set(ByVal value As Date)
            _BeginDate = value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal value As Date)
            _EndDate = value
        End Set
    End Property

    Public Property ApprovedType() As ApprovedDisplayType
        Get
            Return _ApprovedType
        End Get
        Set(ByVal value As ApprovedDisplayType)
            _ApprovedType = value
        End Set
    End Property
    Public Property featuredType() As FeaturedDisplayType
        Get
            Return _featuredType
        End Get
        Set(ByVal value As FeaturedDisplayType)
            _featuredType = value
        End Set
    End Property
    Public Property activeType() As DisplayType
        Get
            Return _activeType
        End Get
        Set(ByVal value As DisplayType)
            _activeType = value
        End Set
    End Property
    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(ByVal value As Integer)
            _CreatedByUserID = value
        End Set
    End Property

    Public Property SearchKey() As String
        Get
            Return _SearchKey
        End Get
        Set(ByVal value As String)
            _SearchKey = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Local but backed by the _language field.
    ''' </summary>
    Public Property Local() As String
        Get
            Return _language
        End Get
        Set(ByVal value As String)
            _language = value
        End Set
    End Property

    Public ReadOnly Property Tags() As List(Of String)
        Get
            Return _tags
        End Get
    End Property

    Public ReadOnly Property CreatedByUsers() As List(Of Integer)
        Get
            Return _CreatedByUsers
        End Get
    End Property


    Public ReadOnly Property RelatedEntryIDs() As List(Of Integer)
        Get
            Return _relatedEntryIDs
        End Get
    End Property

    Public ReadOnly Property ExcludeCategories() As List(Of Integer)
        Get
            Return _ExcludeCategories
        End Get
    End Property

    Public Property RelatedArticleID() As Integer
        Get
            Return _relatedArticleid
        End Get
        Set(ByVal value As Integer)
            _relatedArticleid = value
        End Set
    End Property
End Class
''' <summary>
''' Base for renderers of an article list; a subclass supplies GetDataSource and this class binds it
''' and formats each item. Each display property below returns its backing field once set, and
''' otherwise falls back to ViewSettings or pubModule.
''' </summary>
Public MustInherit Class ArticleListTokenProcessor
    Private Permission As DNNArticlePermission
    Protected ViewSettings As Hashtable
    Protected ctlModule As PortalModuleBase
    Private ViewTabID As Integer

    Public MustOverride Function GetDataSource() As List(Of DNNArticleInfo)

    ''' <summary>
    ''' Stores the view settings, the hosting module control and the tab that rendered article links
    ''' should point to.
    ''' </summary>
    Public Sub New(ByVal moduleid As Integer, ByVal Settings As Hashtable, ByVal ctlModule As PortalModuleBase, ByVal ViewTabID As Integer)
        Dim objController As New DNNArticleController
        Permission = DNNArticlePermissionController.CreateDNNArticlePermission(moduleid)
        ViewSettings = Settings
        Me.ctlModule = ctlModule
        Me.ViewTabID = ViewTabID

    End Sub


    ''' <summary>
    ''' Chooses a DataList when the layout is Table and a Repeater otherwise; the label and list are
    ''' added only when binding produced at least one item, so an empty source yields an empty
    ''' panel, never Nothing.
    ''' </summary>
    Public Function GetRelatedAritcles() As Control
        Dim pnRelatedArticle As New Panel
        Dim lblRelatedArticle As New Label
        lblRelatedArticle.Text = RelatedArticleLabelText
        lblRelatedArticle.CssClass = RelatedArticleLabelCSS

        If RelatedArticleListRepeatLayout = WebControls.RepeatLayout.Table Then
            Dim ctlList As New DataList
            ctlList.CssClass = RelatedArticleListCSS
            ctlList.RepeatDirection = RelatedArticleListRepeatDirection
            ctlList.RepeatColumns = RelatedArticleListRepeatColumn
            ctlList.RepeatLayout = RelatedArticleListRepeatLayout
            ' The handler must be attached before DataBind because ItemDataBound fires during
            ' binding; without it the items would render empty.
            AddHandler ctlList.ItemDataBound, AddressOf lstRelatedArticles_ItemDataBound
            ctlList.DataSource = GetDataSource()
            ctlList.DataBind()
            If ctlList.Items.Count > 0 Then
                pnRelatedArticle.Controls.Add(lblRelatedArticle)
                pnRelatedArticle.Controls.Add(ctlList)
            End If

        Else
            ' The Repeater path applies no CSS class, column count or direction, since Repeater
            ' emits only the item content.
            Dim ctlList As New Repeater
            AddHandler ctlList.ItemDataBound, AddressOf rptContent_ItemDataBound
            ctlList.DataSource = GetDataSource()
            ctlList.DataBind()
            If ctlList.Items.Count > 0 Then
                pnRelatedArticle.Controls.Add(lblRelatedArticle)
                pnRelatedArticle.Controls.Add(ctlList)
            End If
        End If
        Return pnRelatedArticle

    End Function

    ''' <summary>
    ''' Both the DataList and Repeater handlers forward to ItemBound, so an article renders the same
    ''' markup in either layout.
    ''' </summary>
    Sub lstRelatedArticles_ItemDataBound(ByVal sender As Object, ByVal e As DataListItemEventArgs)
        Dim obj As DNNArticleInfo = CType(e.Item.DataItem, DNNArticleInfo)
        ItemBound(obj, e.Item.Controls)
    End Sub

    Sub rptContent_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        Dim obj As DNNArticleInfo = CType(e.Item.DataItem, DNNArticleInfo)
        ItemBound(obj, e.Item.Controls)
    End Sub

    ''' <summary>
    ''' Renders one article by running the related-article template through TokenProcessor and
    ''' adding the result as a Literal to the item.
    ''' </summary>
    Private Sub ItemBound(ByVal obj As DNNArticleInfo, ByVal controls As System.Web.UI.ControlCollection)
        Dim ArticleLink As New Literal
        Dim tempHTMLText As String = ""
        Dim tokenProcessor As New TokenProcessor
        Dim strDisplayTemplate As String = RelatedArticlesDisplayTemplate
        Dim strHomeDirectory As String = ctlModule.PortalSettings.HomeDirectory
        ' For an article from another portal, the portal id segment of the home directory is
        ' swapped. Example: "/Portals/0/" with current portal 0 and article portal 3 becomes
        ' "/Portals/3/". If the path has no "/0/" segment the replace changes nothing.
        If obj.PortalID <> ctlModule.PortalId Then
            strHomeDirectory = ctlModule.PortalSettings.HomeDirectory.Replace("/" & ctlModule.PortalId.ToString & "/", "/" & obj.PortalID.ToString & "/")
        End If
        ' Passes ctlModule.Settings rather than ViewSettings, ViewTabID as the link target and a
        ' fixed "dd/MM/yyyy" date format. The token output is then HTML-decoded before display.
        Dim strHTMLDisplayTemplate As String = HttpUtility.HtmlDecode(tokenProcessor.ProcessTokens(obj, strDisplayTemplate, ViewTabID, ctlModule.Settings, strHomeDirectory, ctlModule.TabId, True, "dd/MM/yyyy"))

        ArticleLink.Text = strHTMLDisplayTemplate
        controls.Add(ArticleLink)
    End Sub

    ''' <summary>
    ''' In VB Nothing compares equal to "", so an unset or empty template falls back to
    ''' pubModule.GetTemplate with the related-article setting keys, a localized default and the
    ''' module's template folder.
    ''' </summary>
    Private _RelatedArticlesDisplayTemplate As String
    Public Property RelatedArticlesDisplayTemplate() As String
        Get
            If _RelatedArticlesDisplayTemplate = "" Then
                Return pubModule.GetTemplate(ViewSettings, "RelatedArticleTemplateTypeSetting", "RelatedArticleTemplateFileSetting", "RelatedArticleTemplate", Localization.GetString("RelatedArticlesDisplayTemplate", pubModule.GetSharedResourceFile), "~/DeskTopModules/DNNArticle/Templates/", ctlModule.Server)
            Else
                Return _RelatedArticlesDisplayTemplate
            End If
        End Get
        Set(ByVal Value As String)
            _RelatedArticlesDisplayTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' The sentinel is a single space, not "", so assigning "" returns an empty label, while the
    ''' default space falls back to the setting.
    ''' </summary>
    Private _RelatedArticleLabelText As String = " "
    Public Property RelatedArticleLabelText() As String
        Get
            If _RelatedArticleLabelText = " " Then
                Return pubModule.SetText(ViewSettings, "RelatedArticleLabelText", "RelatedArticleLabelText")
            Else
                Return _RelatedArticleLabelText
            End If
        End Get
        Set(ByVal Value As String)
            _RelatedArticleLabelText = Value
        End Set
    End Property

    Private _RelatedArticleLabelCSS As String
    Public Property RelatedArticleLabelCSS() As String
        Get
            ' Unlike the label text, an empty or unset CSS class falls back to the setting.
            If _RelatedArticleLabelCSS = "" Then
                Return pubModule.SetText(ViewSettings, "RelatedArticleLabelCSS", "RelatedArticleLabelCSS")
            Else
                Return _RelatedArticleLabelCSS
            End If
        End Get
        Set(ByVal Value As String)
            _RelatedArticleLabelCSS = Value
        End Set
    End Property
    Private _RelatedArticleListCSS As String
    Public Property RelatedArticleListCSS() As String
        Get
            If _RelatedArticleListCSS = "" Then
                ' The settings key is spelled "RelatedArticlelistCSS" here, with a lower-case l.
                Return pubModule.SetText(ViewSettings, "RelatedArticlelistCSS", "RelatedArticlelistCSS")
            Else
                Return _RelatedArticleListCSS
            End If
        End Get
        Set(ByVal Value As String)
            _RelatedArticleListCSS = Value
        End Set
    End Property

    ''' <summary>
    ''' Null.NullInteger marks "not set". The setting is then used when it is a non-empty string,
    ''' and a non-numeric value makes the Integer conversion throw. Otherwise one column is used.
    ''' </summary>
    Private _RelatedArticleListRepeatColumn As Integer = Null.NullInteger
    Public Property RelatedArticleListRepeatColumn() As Integer

        Get
            If Null.IsNull(_RelatedArticleListRepeatColumn) Then
                If CType((ViewSettings("RelatedArticleListRepeatColumn")), String) <> "" Then
                    Return CType(ViewSettings("RelatedArticleListRepeatColumn"), Integer)
                Else
                    Return 1
                End If
            Else
                Return _RelatedArticleListRepeatColumn
            End If
        End Get
        Set(ByVal Value As Integer)
            _RelatedArticleListRepeatColumn = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is an Integer so Null.NullInteger can mark "not set". The setting is
    ''' converted to RepeatDirection with CType, and Vertical is the default.
    ''' </summary>
    Private _RelatedArticleListRepeatDirection As Integer = Null.NullInteger
    Public Property RelatedArticleListRepeatDirection() As System.Web.UI.WebControls.RepeatDirection

        Get
            If Null.IsNull(_RelatedArticleListRepeatDirection) Then
                If CType((ViewSettings("RelatedArticleListRepeatDirection")), String) <> "" Then
                    Return CType(ViewSettings("RelatedArticleListRepeatDirection"), System.Web.UI.WebControls.RepeatDirection)
                Else
                    Return System.Web.UI.WebControls.RepeatDirection.Vertical
                End If
            Else
                Return _RelatedArticleListRepeatDirection
            End If
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.RepeatDirection)
            _RelatedArticleListRepeatDirection = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Table, which makes GetRelatedAritcles use a DataList.
    ''' </summary>
    Private _RelatedArticleListRepeatLayout As Integer = Null.NullInteger
    Public Property RelatedArticleListRepeatLayout() As System.Web.UI.WebControls.RepeatLayout

        Get
            If Null.IsNull(_RelatedArticleListRepeatLayout) Then
                If CType((ViewSettings("RelatedArticleListRepeatLayout")), String) <> "" Then
                    Return CType(ViewSettings("RelatedArticleListRepeatLayout"), System.Web.UI.WebControls.RepeatLayout)
                Else
                    Return System.Web.UI.WebControls.RepeatLayout.Table
                End If
            Else
                Return _RelatedArticleListRepeatLayout
            End If
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.RepeatLayout)
            _RelatedArticleListRepeatLayout = Value

        End Set
    End Property

End Class
''' <summary>
''' Renders the attached files of one article and serves a file when its link or icon is clicked.
''' </summary>
Public Class AttachmentTokenProcess
    Private objArticle As DNNArticleInfo
    Private Permission As DNNArticlePermission
    Private ViewSettings As Hashtable
    Private ctlModule As PortalModuleBase
    Private HomeDirectory As String
    Private _wrapper As S3Wrapper
    ''' <summary>
    ''' An empty Home falls back to the module's portal home directory, which is later prefixed to
    ''' relative file paths when links are opened directly. The S3 wrapper is built for the
    ''' article's module.
    ''' </summary>
    Public Sub New(ByVal objDNNArticle As DNNArticleInfo, ByVal Settings As Hashtable, ByVal Home As String, ByVal ctlModule As PortalModuleBase)
        objArticle = objDNNArticle
        Dim objController As New DNNArticleController
        Permission = DNNArticlePermissionController.CreateDNNArticlePermission(objArticle.ModuleId)
        ViewSettings = Settings
        Me.ctlModule = ctlModule

        HomeDirectory = Home
        If HomeDirectory = "" Then
            HomeDirectory = ctlModule.PortalSettings.HomeDirectory
        End If
        _wrapper = New S3Wrapper(objDNNArticle.ModuleId)
    End Sub

    ''' <summary>
    ''' Builds a new panel holding its own DataList; the label and list are added only when at least
    ''' one file passed the filter.
    ''' </summary>
    Public Function GetAttachment() As Control
        Dim pnFiles As New Panel
        Dim lblFiles As New Label
        lblFiles.Text = AttachmentLabelText
        lblFiles.CssClass = AttachmentLabelCSS

        Dim lstFiles As New DataList
        lstFiles.CssClass = AttachmentListCSS
        lstFiles.RepeatColumns = AttachmentListRepeatColumn
        lstFiles.RepeatDirection = AttachmentListRepeatDirection
        ' File links and icons in the items raise ItemCommand on the list, so this handler is what
        ' turns a click into a download.
        AddHandler lstFiles.ItemCommand, AddressOf lstFile_ItemCommand
        AddHandler lstFiles.ItemDataBound, AddressOf lstFile_ItemDataBound
        GetAttachedFiles(lstFiles)
        If lstFiles.Items.Count > 0 Then
            pnFiles.Controls.Add(lblFiles)
            pnFiles.Controls.Add(lstFiles)
        End If
        Return pnFiles
    End Function

    ''' <summary>
    ''' Configures a DataList supplied by the caller the same way as GetAttachment, and hides it
    ''' when no file passed the filter.
    ''' </summary>
    Public Sub SetAttachmentList(ByVal lstAttachment As DataList)

        lstAttachment.CssClass = AttachmentListCSS
        lstAttachment.RepeatColumns = AttachmentListRepeatColumn
        lstAttachment.RepeatDirection = AttachmentListRepeatDirection
        AddHandler lstAttachment.ItemCommand, AddressOf lstFile_ItemCommand
        AddHandler lstAttachment.ItemDataBound, AddressOf lstFile_ItemDataBound
        GetAttachedFiles(lstAttachment)
        If lstAttachment.Items.Count = 0 Then
            lstAttachment.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Loads the article's files and keeps those the current user may see, then binds them to the
    ''' list.
    ''' </summary>
    Private Sub GetAttachedFiles(ByVal lst As DataList)

        Dim CanView As Boolean = CanViewAttachedFiles

        Dim objController As New DNNArticleFileController
        Dim objList As List(Of DNNArticleFileInfo) = objController.GetDNNArticleFileByArticle(objArticle.ItemId)
        Dim objNewList As New List(Of DNNArticleFileInfo)
        For Each obj As DNNArticleFileInfo In objList
            ' And binds tighter than Or and neither short-circuits, so this is (no roles And
            ' CanView) Or IsInRoles(roles). A file with no roles is kept when CanView is true. A
            ' file with roles is kept when IsInRoles accepts them, whatever CanView is.
            If obj.ViewRoles = "" And CanView Or PortalSecurity.IsInRoles(obj.ViewRoles) Then
                objNewList.Add(obj)
            End If
        Next

        lst.DataSource = objNewList
        lst.DataBind()
    End Sub
    ''' <summary>
    ''' False when no permission object was created for the module.
    ''' </summary>
    Public ReadOnly Property CanViewAttachedFiles() As Boolean
        Get
            If Not Permission Is Nothing Then
                Return Permission.CanViewAttachement
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Read from the article's own module settings, not ViewSettings, and fetched again on each
    ''' access; a missing or empty value means False.
    ''' </summary>
    Private ReadOnly Property TrackLinkClicks() As Boolean
        Get
            Dim lblValue As Boolean = False
            Dim objDNNArticleController As New ModuleController
            Dim ht As Hashtable = objDNNArticleController.GetModuleSettings(objArticle.ModuleId)
            If CType((ht("TrackLinkClicks")), String) <> "" Then
                lblValue = CType(ht("TrackLinkClicks"), Boolean)
            End If
            Return lblValue
        End Get
    End Property

    ''' <summary>
    ''' The CommandArgument is the file URL stored by ProcessAttachmentTokens. S3 URLs are
    ''' redirected to a wrapper URL. Other files are either streamed by pubFile.DownloadFile or
    ''' opened in a new window through an injected script.
    ''' </summary>
    Public Sub lstFile_ItemCommand(ByVal source As Object, ByVal e As DataListCommandEventArgs)
        Try
            Dim fileurl As String = CType(e.CommandArgument, String)
            If fileurl.IndexOf("://s3.") > 0 Then
                ' Redirect with True ends the response by raising ThreadAbortException, which the
                ' empty Catch below swallows so it is not reported as a module error.
                ctlModule.Response.Redirect(_wrapper.GetURL(fileurl), True)
            Else

                Dim objController As New DotNetNuke.Services.FileSystem.FileController
                ' Backslashes are stripped from the URL before the portal file lookup; the same
                ' stripping is applied to the direct and tracked links below.
                Dim objfile As DotNetNuke.Services.FileSystem.FileInfo = GetFile(fileurl.Replace("\", ""), objArticle.PortalID)
                ' Defaults to True, so unless settings say otherwise the file is streamed rather
                ' than exposing its path.
                If HideAttachedFileURL Then

                    ' A False result becomes FileNotFoundException, which the general Catch passes
                    ' to ProcessModuleLoadException.
                    If Not pubFile.DownloadFile(objfile, True) Then Throw New FileNotFoundException()
                Else
                    Dim lblOpen As New Literal
                    Dim strDownload As String
                    ' With tracking on, the link goes through LinkClick for this tab and module.
                    ' Otherwise it is the home directory plus the relative path, for example
                    ' "/Portals/0/" and "docs/a.pdf" give "/Portals/0/docs/a.pdf".
                    If TrackLinkClicks Then strDownload = DotNetNuke.Common.Globals.LinkClick(fileurl.Replace("\", ""), ctlModule.TabId, ctlModule.ModuleId, True) Else strDownload = HomeDirectory & fileurl.Replace("\", "")
                    ' Backslashes are escaped first so the backslashes added by later replacements
                    ' are not doubled. Quotes are escaped, "<" becomes \x3C so the text cannot
                    ' close the script tag, and CR/LF become escapes so the literal stays on one
                    ' line.
                    lblOpen.Text = "<script language=javascript>" & "window.open('" & strDownload.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace("<", "\x3C").Replace(vbCr, "\r").Replace(vbLf, "\n") & "');</script>"
                    ' AddAt(0) puts the script before the module's other controls.
                    ctlModule.Controls.AddAt(0, lblOpen)
                End If
            End If
        Catch ex As System.Threading.ThreadAbortException

        Catch ex As Exception
            DotNetNuke.Services.Exceptions.ProcessModuleLoadException(ctlModule, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Splits the path into folder and file name by removing the name from the path. For example,
    ''' "docs/a.pdf" gives folder "docs/" and name "a.pdf". Returns Nothing when the folder is not
    ''' found.
    ''' </summary>
    Function GetFile(ByVal FilePath As String, ByVal PortalId As Integer) As DotNetNuke.Services.FileSystem.FileInfo
        Dim objController As New DotNetNuke.Services.FileSystem.FolderController
        Dim objFolder As DotNetNuke.Services.FileSystem.FolderInfo
        Dim objFile As DotNetNuke.Services.FileSystem.FileInfo
        Dim filename As String = Path.GetFileName(FilePath)
        objFolder = objController.GetFolder(PortalId, FilePath.Replace(filename, ""), False)
        If objFolder Is Nothing Then
            Return Nothing
        Else
            Dim objController2 As New DotNetNuke.Services.FileSystem.FileController
            Return objController2.GetFile(filename, PortalId, objFolder.FolderID)

        End If

    End Function
    ''' <summary>
    ''' Builds a PlaceHolder for each bound file from AttachmentTemplate, which is read again for
    ''' every item.
    ''' </summary>
    Public Sub lstFile_ItemDataBound(ByVal sender As Object, ByVal e As DataListItemEventArgs)
        Dim obj As DNNArticleFileInfo = CType(e.Item.DataItem, DNNArticleFileInfo)
        Dim FilePanel As New PlaceHolder
        ProcessAttachmentTokens(obj, AttachmentTemplate, FilePanel)
        e.Item.Controls.Add(FilePanel)
    End Sub

    ''' <summary>
    ''' Splits the template on the three tokens and emits each text piece as a Literal. It then
    ''' looks at the template at a running offset to see which token followed that piece. Example
    ''' "A[FILELINK]B[DOWNLOADICON]": pieces "A","B","". The offset goes 1, then 11 after the
    ''' 10-character token, 12, then 26, and Substring(26) is "", so nothing is added at the end.
    ''' </summary>
    Public Sub ProcessAttachmentTokens(ByVal obj As DNNArticleFileInfo, ByVal template As String, ByVal plcontent As PlaceHolder)
        Dim startPos As Integer = 0
        Dim strHTML As String = template
        Dim i As Integer
        ' New String(2) declares an upper bound of 2, giving three tokens. Matching is ordinal and
        ' case-sensitive, and any other bracketed text stays as literal output.
        Dim matches As String() = New [String](2) {"[FILETYPEICON]", "[FILELINK]", "[DOWNLOADICON]"}
        Dim tokens As String() = strHTML.Split(matches, StringSplitOptions.None)


        For i = 0 To tokens.Length - 1
            Dim ltcontrol As New Literal
            ltcontrol.Text = tokens(i)
            plcontent.Controls.Add(ltcontrol)
            startPos += tokens(i).Length
            Dim strToken As String = strHTML.Substring(startPos)

            If strToken.StartsWith("[FILETYPEICON]") Then

                Dim imgFileType As New Image
                ' The icon is chosen from the file URL's extension by GetImageUrl.
                imgFileType.ImageUrl = GetImageUrl(obj.URL)
                imgFileType.BorderWidth = Unit.Parse("0")
                plcontent.Controls.Add(imgFileType)
                startPos += "[FILETYPEICON]".Length
            ElseIf strToken.StartsWith("[FILELINK]") Then
                ' The link and download icon both carry the file URL as CommandArgument, so
                ' clicking either raises ItemCommand on the list handled by lstFile_ItemCommand.
                Dim LnkFileName As New LinkButton
                LnkFileName.Text = obj.Title
                LnkFileName.CommandArgument = obj.URL
                LnkFileName.CssClass = "Normal"
                plcontent.Controls.Add(LnkFileName)
                startPos += "[FILELINK]".Length
            ElseIf strToken.StartsWith("[DOWNLOADICON]") Then
                Dim imgDownload As New ImageButton
                imgDownload.CommandArgument = obj.URL
                imgDownload.ImageUrl = DotNetNuke.Common.Globals.ResolveUrl("~/images/FileManager/files/download.gif")
                plcontent.Controls.Add(imgDownload)
                startPos += "[DOWNLOADICON]".Length

            End If
        Next


    End Sub
    ''' <summary>
    ''' Maps an extension to an icon under the FileManager icons folder. For example, "report.pdf"
    ''' gives "pdf.gif" when that file exists on disk. A missing extension or icon gives "File.gif",
    ''' and an exception inside the Try gives "".
    ''' </summary>
    Private Function GetImageUrl(ByVal imgurl As String) As String


        Dim file As String = System.IO.Path.GetExtension(imgurl).Replace(".", "")
        Dim imageUrl As String = ""
        Dim strImagePath As String = "~/images/FileManager/Icons/"

        Try
            If file <> "" AndAlso System.IO.File.Exists(Current.Server.MapPath(strImagePath & file & ".gif")) Then
                imageUrl = strImagePath & file & ".gif"
            Else
                imageUrl = strImagePath & "File.gif"
            End If
        Catch exc As Exception
            Return ""
        End Try
        Return imageUrl
    End Function

    ''' <summary>
    ''' The template and the three label and CSS properties below go through pubModule.SetText on
    ''' every access, with no caching.
    ''' </summary>
    Public ReadOnly Property AttachmentTemplate() As String
        Get

            Dim lblValue As String = pubModule.SetText(ViewSettings, "AttachmentTemplate", "AttachmentTemplate")

            Return lblValue
        End Get
    End Property

    Public ReadOnly Property AttachmentLabelText() As String
        Get
            Dim lblValue As String = pubModule.SetText(ViewSettings, "AttachmentLabelText", "AttachmentLabelText")
            Return lblValue
        End Get
    End Property

    Public ReadOnly Property AttachmentLabelCSS() As String
        Get
            Dim lblValue As String = pubModule.SetText(ViewSettings, "AttachmentLabelCSS", "AttachmentLabelCSS")
            Return lblValue
        End Get
    End Property

    Public ReadOnly Property AttachmentListCSS() As String
        Get
            Dim lblValue As String = pubModule.SetText(ViewSettings, "AttachmentListCSS", "AttachmentListCSS")
            Return lblValue
        End Get
    End Property
    ''' <summary>
    ''' One column when the setting is missing or empty; a non-numeric value makes the Integer
    ''' conversion throw.
    ''' </summary>
    Public ReadOnly Property AttachmentListRepeatColumn() As Integer
        Get
            If CType((ViewSettings("AttachmentListRepeatColumn")), String) <> "" Then
                Return CType(ViewSettings("AttachmentListRepeatColumn"), Integer)
            Else
                Return 1

            End If

        End Get

    End Property
    ''' <summary>
    ''' Vertical when the setting is missing or empty; otherwise the value is converted to
    ''' RepeatDirection with CType.
    ''' </summary>
    Public ReadOnly Property AttachmentListRepeatDirection() As System.Web.UI.WebControls.RepeatDirection

        Get
            If CType((ViewSettings("AttachmentListRepeatDirection")), String) <> "" Then
                Return CType(ViewSettings("AttachmentListRepeatDirection"), System.Web.UI.WebControls.RepeatDirection)
            Else
                Return System.Web.UI.WebControls.RepeatDirection.Vertical
            End If
        End Get

    End Property

    ''' <summary>
    ''' True when the setting is missing or empty, which makes lstFile_ItemCommand stream files
    ''' instead of opening their path.
    ''' </summary>
    Protected ReadOnly Property HideAttachedFileURL() As Boolean
        Get
            If CType((ViewSettings("HideAttachedFileURL")), String) <> "" Then
                Return CType(ViewSettings("HideAttachedFileURL"), Boolean)
            Else
                Return True
            End If

        End Get
    End Property

End Class
''' <summary>
''' Adapts AttachmentTokenProcess to IControlToken, building a new processor per call; the TabID and
''' para arguments are not used.
''' </summary>
Public Class AttachmentTokenProcessWrapper
    Implements IControlToken
    Public Function ProcessToken(ByVal objDNNArticle As DNNArticleInfo, ByVal Settings As Hashtable, ByVal HomeDirectory As String, ByVal ctlModule As DotNetNuke.Entities.Modules.PortalModuleBase, ByVal TabID As Integer, ByVal para As String) As System.Web.UI.Control Implements IControlToken.ProcessToken
        Dim processor As New AttachmentTokenProcess(objDNNArticle, Settings, HomeDirectory, ctlModule)
        Return processor.GetAttachment()
    End Function

End Class
''' <summary>
''' Lists the articles of one category, feeding the base class's related-article rendering.
''' </summary>
Public Class CategoryArticleTokenProcessor
    Inherits ArticleListTokenProcessor
    Private Settings As Hashtable
    Private objCategoryInfo As CategoryInfo
    ''' <summary>
    ''' The category's module id selects the permission object in the base constructor; Settings is
    ''' also kept here because the base field is not read below.
    ''' </summary>
    Public Sub New(ByVal objCategoryInfo As CategoryInfo, ByVal Settings As Hashtable, ByVal ctlModule As DotNetNuke.Entities.Modules.PortalModuleBase, ByVal ViewTabID As Integer)
        MyBase.New(objCategoryInfo.ModuleID, Settings, ctlModule, ViewTabID)
        Me.Settings = Settings
        Me.objCategoryInfo = objCategoryInfo

    End Sub
    ''' <summary>
    ''' Queries active, approved articles of any featured state for the category id passed as a
    ''' string. The query uses the current user's id and the CheckPermission flag, and passes
    ''' TopNumber both as the count and as the last argument, after 1.
    ''' </summary>
    Public Overrides Function GetDataSource() As System.Collections.Generic.List(Of DNNArticleInfo)
        Dim objController As New DNNArticleController
        Dim CategoryRelatedArticleList As List(Of DNNArticleInfo) = objController.GetPageArticlesBySQL(Null.NullInteger, "", objCategoryInfo.ItemID.ToString, ViewOrder, TopNumber, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, ctlModule.UserId, CheckPermission, Null.NullInteger, Null.NullDate, Null.NullDate, 1, TopNumber)
        Return CategoryRelatedArticleList
    End Function

    ''' <summary>
    ''' Ten articles when the setting is missing or empty; a non-numeric value makes the Integer
    ''' conversion throw.
    ''' </summary>
    Public ReadOnly Property TopNumber() As Integer
        Get
            Dim value As Integer = 10
            If (Not Settings("TopNumber") Is Nothing) AndAlso CType((Settings("TopNumber")), String) <> "" Then
                value = CType((Me.Settings("TopNumber")), Integer)

            End If
            Return value
        End Get
    End Property
    ''' <summary>
    ''' Order is appended only when OrderField exists, and the result is upper-cased. The default
    ''' gives " CREATEDDATE DESC". OrderField "Title" with Order "asc" gives " TITLE  ASC ", with
    ''' two spaces between the parts.
    ''' </summary>
    Public ReadOnly Property ViewOrder() As String
        Get
            Dim lblValue As String = " CreatedDate Desc"

            If Not Settings("OrderField") Is Nothing Then
                lblValue = " " & CType(Settings("OrderField"), String) & " "
                If Not Settings("Order") Is Nothing Then
                    lblValue = lblValue & " " & CType(Settings("Order"), String) & " "
                End If
            End If
            Return lblValue.ToUpper
        End Get
    End Property
    ''' <summary>
    ''' Read from the category's module settings rather than the Settings passed in; it is False
    ''' when there is no category or the value is missing or empty.
    ''' </summary>
    Public ReadOnly Property CheckPermission() As Boolean
        Get
            Dim lblValue As Boolean = False
            If Not objCategoryInfo Is Nothing Then

                Dim objModuleController As New ModuleController
                Dim ht As Hashtable = objModuleController.GetModuleSettings(objCategoryInfo.ModuleID)
                If Not ht("CheckPermission") Is Nothing Then
                    If CType((ht("CheckPermission")), String) <> "" Then
                        lblValue = CType(ht("CheckPermission"), Boolean)
                    End If
                End If
            End If
            Return lblValue
        End Get
    End Property


End Class
