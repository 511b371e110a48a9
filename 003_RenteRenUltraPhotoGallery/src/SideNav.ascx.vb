' Side-navigation Flash gallery. It overrides the base class hooks that fill the gallery XML. The
' gallery node gets thumbnail size and music from the module's first album. Album nodes get
' nothing extra. Photo nodes get id, text, link, a download flag and image URLs. Page_Load reads
' the configuration XML and, when onClick is Lightbox, registers jQuery, the thickbox scripts and
' their stylesheet.
Imports RenteRen.UltraPhotoGallery.Presentation
Imports System.Xml
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web
Imports DotNetNuke.UI.Utilities
Imports System.Web.UI

Partial Class SideNav
    Inherits FlashGalleryBase

#Region " Web Form Designer Generated Code "

    'The Web Form Designer requires this call.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: The Web Form Designer requires this call.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The leading &amp; lets this be appended to an existing parameter list. For example,
    ''' ModulePath /DesktopModules/X/ gives &amp;baseUrl=/DesktopModules/X/.
    ''' </summary>
    Protected Overrides Function GetAdditionalParams() As String
        Return String.Concat("&baseUrl=", ModulePath)
    End Function

    ''' <summary>
    ''' Only the module's first album is used. With no album, the node is left without these
    ''' attributes.
    ''' </summary>
    Protected Overrides Sub XmlGalleryNode(ByVal objElement As XmlElement)
        Dim alb As AlbumInfo = AlbumController.GetFirst(ModuleId)
        If Not alb Is Nothing Then
            objElement.SetAttribute("tnWidth", alb.TnWidth.ToString())
            objElement.SetAttribute("tnHeight", alb.TnHeight.ToString())
            ' An absolute URL is used as is. A bare file name is placed under the portal home
            ' directory, the album's server path and /mp3/. For example, /Portals/0/ + gallery +
            ' /mp3/ + a.mp3 gives /Portals/0/gallery/mp3/a.mp3.
            If alb.Audio <> "" Then
                If (Utility.IsURL(alb.Audio)) Then
                    objElement.SetAttribute("music", alb.Audio)
                Else
                    objElement.SetAttribute("music", PortalSettings.HomeDirectory & alb.ServerPath_Left & "/mp3/" & alb.Audio)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Album nodes receive no extra attributes for this layout.
    ''' </summary>
    Protected Overrides Sub XmlAlbumNode(ByVal objElement As XmlElement, ByVal objAlbumInfo As AlbumInfo)

    End Sub

    Protected Overrides Sub XmlPhotoNode(ByVal objElement As XmlElement, ByVal objPhotoInfo As PhotoInfo)
        objElement.SetAttribute("id", objPhotoInfo.ItemId.ToString())
        objElement.SetAttribute("title", objPhotoInfo.Title)
        objElement.SetAttribute("description", objPhotoInfo.Description)
        objElement.SetAttribute("link", objPhotoInfo.SafeLink)
        ' dl is written, carrying the photo id, only when the photo has a resource name.
        If objPhotoInfo.ResName <> "" Then
            objElement.SetAttribute("dl", objPhotoInfo.ItemId.ToString)
        End If

        Dim strImageUrl As String = ""
        Dim strTnImageUrl As String = ""
        Dim strHvImageUrl As String = ""

        ' FormatedFilePaths fills the URL strings passed to it; only the full-size and thumbnail
        ' URLs are written out.
        Me.FormatedFilePaths(objPhotoInfo, strImageUrl, strTnImageUrl, strHvImageUrl)
        objElement.SetAttribute("src", strImageUrl)
        objElement.SetAttribute("tnSrc", strTnImageUrl)
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lightboxOn As Boolean = False
        ' A missing or unreadable configuration file leaves lightbox off. The exception is
        ' swallowed so the gallery still renders.
        Try
            Dim xmlDoc As XmlDocument = Utility.ReadXML(ConfigurationFilePathMapped)
            lightboxOn = xmlDoc.DocumentElement.GetAttribute("onClick") = "Lightbox"
        Catch ex As Exception

        End Try
        If lightboxOn Then
            RegisterScriptLibrary("jQuery.min.js")
            RegisterScriptBlock("jQueryNoConflict", "if(($+"""").length<100) jQuery.noConflict();")
            RegisterScriptLibrary("thickbox.js")
            RegisterScriptLibrary("UMG_thickbox.js")
            ' Gives the client scripts the absolute URL of the module folder, built from the
            ' domain and the module path.
            RegisterScriptBlock("uvgPath", "var uvgPath = '" & GetDomain() & ModulePath & "';")
            ' The stylesheet goes in as a raw link tag through ClientAPI, with its path resolved
            ' relative to this control.
            ClientAPI.RegisterClientScriptBlock(Page, "ThickboxCss", "<link rel=""stylesheet"" type=""text/css"" href=""" + ResolveUrl("Thickbox.css") + """ media=""screen"" />")
        End If

    End Sub
End Class
