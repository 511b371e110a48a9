Imports System.Web.UI.WebControls

Imports DotNetNuke.Services.Exceptions

Public MustInherit Class QuickCreateAlbum
    Inherits UPGControlBase

    Protected WithEvents optInfo As RadioButtonList

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        Me.ctlHeader.ID = "Header"
        Me.ctlHeader.ModuleConfiguration = Me.ModuleConfiguration

    End Sub

#End Region

    Private Sub btnQuicklyCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuicklyCreate.Click
        ' Create Personal album
        Dim al As New AlbumInfo
        ' Personal and community galleries name the album after the user; every other mode
        ' gets a fixed title.
        If GalleryMode = RunMode.PersonalGallery Or GalleryMode = RunMode.Community Then
            al.Title = UserInfo.DisplayName
        Else
            al.Title = "My first album"
        End If
        ' Forward slashes become backslashes, and the literal segment "(Album ID)" is appended
        ' as is.
        al.ServerPath = ServerPath.Replace("/", "\") & "\(Album ID)"
        al.TnWidth = CType(Config.GetSetting(UPGSettingKey_Int.AlbumLogoWidth), Integer)
        al.TnHeight = CType(Config.GetSetting(UPGSettingKey_Int.AlbumLogoHeight), Integer)
        With PresentationProvider
            Dim albumDefaultSize As Drawing.Size = New Drawing.Size( _
            CType(Config.GetSetting(UPGSettingKey_Int.GalleryWidth), Integer), GalleryHeight)
            Dim maxSize As Drawing.Size = .GetMaxPhotoSize(albumDefaultSize, Me)
            al.MaxPhotoWidth = maxSize.Width
            al.MaxPhotoHeight = maxSize.Height
        End With
        al.NeedApproval = False
        al.CreatedByUser = UserId
        al.CreatedDate = Date.Now
        al.ModuleId = ModuleId
        al.PortalId = PortalId
        ' The id returned by Add is stored back on the album.
        al.ItemId = AlbumController.Add(FileSystemControllerInstance, al)

        Dim returnAction As String = Request.QueryString("Return")
        ' A missing Return key also lands here, because Nothing equals "" in VB, so it falls
        ' back to the Upload action.
        If returnAction = "" Then returnAction = "Upload"
        ' Redirect ends the response, so nothing after it runs.
        Response.Redirect(EditUrl(returnAction))

    End Sub

End Class
