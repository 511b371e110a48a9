Imports LORSARIA.BIZ
Imports LORSARIA.BIZ.HttpUtilities
Imports LORSARIA.BIZ.VersionUtil
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Modules
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class Snipshot
    Inherits AspxPageBase

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#Region "Event Handlers"

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Photoid As Integer
        Dim oPhoto As PhotoInfo

        Photoid = Utility.SafeParse(MD5.DecryptString(Request.QueryString("PhotoId")))

        If Photoid <= 0 Then
            Exit Sub
        End If
        oPhoto = PhotoController.Get(Photoid)

        Dim oAlbum As AlbumInfo
        oAlbum = AlbumController.Get(oPhoto.AlbumId)

        ' get albums folder path
        Dim ServerPath As String
        ServerPath = CurrentPortalSettings.HomeDirectoryMapPath & oAlbum.ServerPath

        Dim oFile As HttpPostedFile
        oFile = Request.Files("photo")

        If oFile Is Nothing Then
            Exit Sub
        End If

        If oFile.ContentLength = 0 Then
            Exit Sub
        End If

        oFile.SaveAs(Path.Combine(ServerPath, oPhoto.Src))

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

#End Region

End Class
