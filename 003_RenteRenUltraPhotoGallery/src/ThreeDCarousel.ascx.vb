Imports System.Xml

Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports RenteRen.UltraPhotoGallery.Utility

''' <summary>
''' Feeds photos to the Flash carousel as flat XML, with no album nodes, and can register a
''' Thickbox lightbox.
''' </summary>
Public MustInherit Class ThreeDCarousel
    Inherits FlashGalleryBase

    ''' <summary>
    ''' Caches album paths between XmlPhotoNode calls. The -1 starting value forces a lookup for
    ''' the first photo. After that, AlbumController.Get runs only when the album id changes, so
    ''' consecutive photos from the same album cost one lookup.
    ''' </summary>
    Private _previousAlbumId As Int32 = -1
    Private _previousAlbumPath As String = ""
    Private _previousAlbumTnPath As String = ""

#Region " Web Form Designer Generated Code "

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected Overrides Function GetAdditionalParams() As String
        ' Gives the viewer the module path as its base URL.
        Return "&baseUrl=" + Me.ModulePath
    End Function

    Protected Overrides Sub XmlAlbumNode(ByVal objElement As System.Xml.XmlElement, ByVal objAlbumInfo As AlbumInfo)
        ' do not add album nodes, <album> will be a flat XML
    End Sub

    Protected Overrides Sub XmlPhotoNode(ByVal objElement As System.Xml.XmlElement, ByVal objPhotoInfo As PhotoInfo)
        If _previousAlbumId <> objPhotoInfo.AlbumId Then
            _previousAlbumId = objPhotoInfo.AlbumId
            Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)
            _previousAlbumPath = Me.PortalSettings.HomeDirectory + objAlbumInfo.ServerPath_Left + "/"
            ' Thumbnails sit in a thumbs subfolder under the album folder in the portal home
            ' directory.
            _previousAlbumTnPath = Me.PortalSettings.HomeDirectory + objAlbumInfo.ServerPath_Left + "/thumbs/"
        End If

        ' this piece of XML needs to be expanded:
        ' <photo id="344" title="photo10" description="" 
        ' src="Portals/0/UltraPhotoGallery/Photos/walking.png" 
        ' tnSrc="Portals/0/UltraPhotoGallery/Photos/thumbs/walking.png"/>
        objElement.SetAttribute("id", objPhotoInfo.ItemId.ToString)
        objElement.SetAttribute("title", objPhotoInfo.Title)
        objElement.SetAttribute("description", objPhotoInfo.Description)
        objElement.SetAttribute("link", objPhotoInfo.SafeLink)
        Dim strImage As String = ""
        Dim strThumbnail As String = ""
        Dim strAdditionalParams As String = ""
        ' The src and tnSrc values come from FormatedFilePaths, not from the cached album
        ' paths.
        FormatedFilePaths(objPhotoInfo, strImage, strThumbnail, strAdditionalParams)
        objElement.SetAttribute("src", strImage)
        objElement.SetAttribute("tnSrc", strThumbnail)
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim blnLightbox As Boolean = False
        Try
            ' Any failure while reading the configuration, such as a missing file, leaves the
            ' lightbox off and registers no scripts.
            Dim xmlConfig As XmlDocument = Utility.ReadXML(Me.ConfigurationFilePathMapped)
            ' Only the exact value "Lightbox" enables it.
            blnLightbox = xmlConfig.DocumentElement.GetAttribute("onClick") = "Lightbox"
        Catch exc As Exception

        End Try

        If blnLightbox Then
            ' thickbox.js depends on jQuery, so jQuery is registered first.
            Me.RegisterScriptLibrary("jQuery.min.js")
            ' jQuery.noConflict is called only when $ converted to text is under 100
            ' characters. Otherwise $ is left as it is.
            Me.RegisterScriptBlock("jQueryNoConflict", "if(($+" + Chr(34) + Chr(34) + ").length<100) jQuery.noConflict();")
            Me.RegisterScriptLibrary("thickbox.js")
            Me.RegisterScriptLibrary("UMG_thickbox.js")
            ' Exposes the domain plus the module path as the global uvgPath for the lightbox
            ' scripts.
            Me.RegisterScriptBlock("uvgPath", "var uvgPath = '" & GetDomain() & Me.ModulePath + "';")
            ' The stylesheet URL is resolved relative to this control.
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "ThickboxCss", "<link rel=""stylesheet"" type=""text/css"" href=""" & Me.ResolveUrl("Thickbox.css") & """ media=""screen"" />")
        End If
    End Sub

End Class
