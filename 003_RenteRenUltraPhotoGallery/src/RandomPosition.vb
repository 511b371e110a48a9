Imports System.Web
Imports System.Web.UI

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Imports System.Xml

Public MustInherit Class RandomPosition
    Inherits FlashGalleryBase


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
    ''' These hold the last album's folder paths; -1 means no album has been looked up yet.
    ''' </summary>
    Private _previousAlbumId As Integer = -1
    Private _previousAlbumPath As String = ""
    Private _previousAlbumTnPath As String = ""

    Protected Overrides Function GetAdditionalParams() As String
        ' The value starts with "&" so it can be appended to the existing query parameters.
        Return "&baseUrl=" & ModulePath
    End Function

    Protected Overrides Sub XmlAlbumNode(ByVal objElement As System.Xml.XmlElement, ByVal objAlbumInfo As RenteRen.UltraPhotoGallery.AlbumInfo)
        ' do nothing
    End Sub

    Protected Overrides Sub XmlPhotoNode(ByVal objElement As System.Xml.XmlElement, ByVal objPhotoInfo As RenteRen.UltraPhotoGallery.PhotoInfo)
        ' The album is fetched only when AlbumId changes. Photos grouped by album therefore
        ' cost one lookup per album.
        If _previousAlbumId <> objPhotoInfo.AlbumId Then
            _previousAlbumId = objPhotoInfo.AlbumId
            Dim album As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)
            _previousAlbumPath = PortalSettings.HomeDirectory & album.ServerPath_Left & "/"
            _previousAlbumTnPath = PortalSettings.HomeDirectory & album.ServerPath_Left & "/thumbs/"
        End If
        objElement.SetAttribute("id", objPhotoInfo.ItemId.ToString)
        objElement.SetAttribute("title", objPhotoInfo.Title)
        objElement.SetAttribute("description", objPhotoInfo.Description)
        objElement.SetAttribute("link", objPhotoInfo.SafeLink)
        ' When the thumbnail is a full URL, both sources are used unchanged. Otherwise both
        ' are built from the album folder and Src, e.g. tnSrc = HomeDirectory &
        ' ServerPath_Left & "/thumbs/" & Src, not TnSrc.
        If Utility.IsURL(objPhotoInfo.TnSrc) Then
            objElement.SetAttribute("src", objPhotoInfo.Src)
            objElement.SetAttribute("tnSrc", objPhotoInfo.TnSrc)
        Else
            objElement.SetAttribute("src", _previousAlbumPath & objPhotoInfo.Src)
            objElement.SetAttribute("tnSrc", _previousAlbumTnPath & objPhotoInfo.Src)
        End If
    End Sub



End Class
