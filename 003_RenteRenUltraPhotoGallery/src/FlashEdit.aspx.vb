Imports System.Web
Imports System.Drawing
Imports DotNetNuke.Entities.Modules
Imports System.Drawing.Imaging
Imports DotNetNuke.Entities.Users
Imports System.Xml

Partial Public Class FlashEdit
    Inherits AspxPageBase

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
    End Sub

#End Region

    ''' <summary>
    ''' Serves two Flash requests. "isEditable" returns an XML flag telling whether the current user
    ''' may edit the album. "edit" saves a new photo title and description and writes no body. Any
    ''' other action does nothing.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim strAction As String = Request.QueryString("action")

        Dim intAlbumId As Int32 = Utility.SafeParse(Request.QueryString("AlbumId"))
        Dim intPhotoId As Int32 = Utility.SafeParse(Request.QueryString("PhotoId"))
        ' Action names are matched case-sensitively here.
        If strAction = "isEditable" Then
            Response.Clear()
            Response.ContentType = "text/xml"
            Dim objAlbum As AlbumInfo = AlbumController.Get(intAlbumId)
            Dim blnAllow As Boolean
            ' Approval permission on the album is what both actions require for editing.
            If AlbumController.HasPermission(objAlbum, UserController.GetCurrentUserInfo(), PermissionType.Approval) Then
                blnAllow = True
            Else
                blnAllow = False
            End If
            Dim objXmlTextWriter As New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
            objXmlTextWriter.WriteStartDocument()
            objXmlTextWriter.WriteStartElement("flashEdit")
            objXmlTextWriter.WriteAttributeString("allowEdit", blnAllow.ToString())
            ' WriteEndDocument also closes the still-open flashEdit element. The allowEdit value
            ' is "True" or "False" from Boolean.ToString.
            objXmlTextWriter.WriteEndDocument()
            objXmlTextWriter.Flush()
            objXmlTextWriter.Close()
            Response.End()
        ElseIf strAction = "edit" Then
            Dim objPhoto As PhotoInfo = PhotoController.Get(intPhotoId)
            ' An unknown photo, like a user without approval rights below, ends the request
            ' silently with no response body.
            If objPhoto Is Nothing Then Return


            Dim objAlbum As AlbumInfo = AlbumController.Get(objPhoto.AlbumId)

            Dim certainPortalSettings As DotNetNuke.Entities.Portals.PortalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings()

            Dim blnAlbumAccess As Boolean = AlbumController.HasPermission(objAlbum, UserController.GetCurrentUserInfo(), PermissionType.Approval)

            If Not blnAlbumAccess Then Return

            Dim strTitle As String
            Dim strDescription As String
            ' Both texts pass through ProcessFlashText before being compared with the stored
            ' values.
            strTitle = Utility.ProcessFlashText(Request.QueryString("title"))
            strDescription = Utility.ProcessFlashText(Request.QueryString("description"))

            ' The photo is saved only when the title or description differs, so an unchanged edit
            ' causes no update. For example, sending back the same title with a new description
            ' still triggers one save.
            If strTitle <> objPhoto.Title Or strDescription <> objPhoto.Description Then
                objPhoto.Title = strTitle
                objPhoto.Description = strDescription
                ' The FileSystemController is built for the album's own module, matching how
                ' uploads are handled.
                PhotoController.Update(New FileSystemController(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings(), objAlbum.ModuleId), objPhoto)
            End If
        End If
    End Sub

End Class
