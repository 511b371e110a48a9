Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports DotNetNuke
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Imports RenteRen.UltraPhotoGallery.Base

''' <summary>
''' Mac-style flash gallery control: it overrides the FlashGalleryBase hooks that fill the gallery,
''' album and photo XML elements and the extra query parameters, and registers the thickbox scripts
''' and stylesheet when the page loads.
''' </summary>
Public MustInherit Class MacStyle
    Inherits FlashGalleryBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private _lastModifiedDate As DateTime

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Copies the album logo width and height settings onto the gallery element as text attributes.
    ''' </summary>
    Protected Overrides Sub XmlGalleryNode(ByVal objElement As System.Xml.XmlElement)
        objElement.SetAttribute("logoWidth", Me.Item(UPGSettingKey_Int.AlbumLogoWidth).ToString)
        objElement.SetAttribute("logoHeight", Me.Item(UPGSettingKey_Int.AlbumLogoHeight).ToString)

    End Sub
    ''' <summary>
    ''' Builds a run of "&amp;name=value" pairs that is appended to an existing query string, e.g.
    ''' price "9.99" and module path "/DesktopModules/UPG/" give
    ''' "&amp;price=9.99&amp;baseUrl=/DesktopModules/UPG/&amp;galleryUrl=..." plus an optional
    ''' awsBucket pair.
    ''' </summary>
    Protected Overrides Function GetAdditionalParams() As String
        Dim objStringBuilder As New StringBuilder
        Dim price As String = Item(UPGSettingKey_String.Price)
        ' The price pair is left out entirely when the Price setting is empty.
        If price <> "" Then
            objStringBuilder.Append("&price=" & price)
        End If
        objStringBuilder.Append("&baseUrl=" & ModulePath)
        'Unlike the StandAlone version, we don't need to specify the server path.  
        'Instead of using the Alias (the browser's url), use the real url.
        Dim strUrl As String = ""
        ' If GalleryMode is none of the four listed values, strUrl stays empty and galleryUrl is
        ' sent with no value.
        Select Case Me.GalleryMode
            Case GalleryMode.Normal, GalleryMode.Secure
                strUrl = DotNetNuke.Common.Globals.NavigateURL(Me.TabId)
            Case GalleryMode.Gallery, GalleryMode.Landing
                ' Gallery and Landing modes add one path parameter from the UserKey setting and
                ' UserKeyId, e.g. key "uid" and id 7 give "uid=7", so the link leads back to that
                ' user's gallery.
                strUrl = DotNetNuke.Common.Globals.NavigateURL(Me.TabId, "", New String() {Item(UPGSettingKey_String.UserKey) & "=" & UserKeyId.ToString})
        End Select

        objStringBuilder.Append("&galleryUrl=" & strUrl)
        ' The host setting is read twice, and awsBucket is appended only when it is non-empty.
        If HostSettingsController.GetHostSettings("AWS_Bucket_UMG") <> "" Then
            objStringBuilder.Append("&awsBucket=" & HostSettingsController.GetHostSettings("AWS_Bucket_UMG"))
        End If
        Return objStringBuilder.ToString
    End Function
    ''' <summary>
    ''' Writes one album's attributes; the logo is only written when set, and the image and
    ''' thumbnail folders are both derived from the portal home directory and the album's
    ''' ServerPath_Left.
    ''' </summary>
    Protected Overrides Sub XmlAlbumNode(ByVal objElement As System.Xml.XmlElement, ByVal objAlbumInfo As AlbumInfo)
        objElement.SetAttribute("id", objAlbumInfo.ItemId.ToString)
        objElement.SetAttribute("title", objAlbumInfo.Title)
        objElement.SetAttribute("description", objAlbumInfo.Description)
        If objAlbumInfo.Logo <> "" Then
            Dim strLogoSrc As String
            If Utility.IsURL(objAlbumInfo.Logo) Then
                strLogoSrc = objAlbumInfo.Logo
            Else
                ' A relative logo is looked up in the album's "tn" folder, e.g. "/Portals/0/" +
                ' "Gallery/Album1" + "/tn/" + "a.jpg" gives "/Portals/0/Gallery/Album1/tn/a.jpg".
                strLogoSrc = PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/tn/" & objAlbumInfo.Logo
            End If
            objElement.SetAttribute("logo", strLogoSrc)
        End If
        ' imagePath and tnPath end in "/" so the client can append a file name directly.
        objElement.SetAttribute("imagePath", PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/")
        objElement.SetAttribute("tnPath", PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/thumbs/")
        objElement.SetAttribute("tnWidth", objAlbumInfo.TnWidth.ToString)
        objElement.SetAttribute("tnHeight", objAlbumInfo.TnHeight.ToString)
    End Sub
    ''' <summary>
    ''' Writes one photo's attributes; tnSrc is omitted rather than written empty when the photo has
    ''' no thumbnail source.
    ''' </summary>
    Protected Overrides Sub XmlPhotoNode(ByVal objElement As System.Xml.XmlElement, ByVal objPhotoInfo As PhotoInfo)
        objElement.SetAttribute("id", objPhotoInfo.ItemId.ToString)
        objElement.SetAttribute("title", objPhotoInfo.Title)
        objElement.SetAttribute("description", objPhotoInfo.Description)
        objElement.SetAttribute("link", objPhotoInfo.SafeLink)
        objElement.SetAttribute("src", objPhotoInfo.Src)
        If objPhotoInfo.TnSrc <> "" Then
            objElement.SetAttribute("tnSrc", objPhotoInfo.TnSrc)
        End If

    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        RegisterScriptLibrary("jQuery.min.js")
        ' jQuery is registered first because the later thickbox scripts depend on it; this block
        ' calls jQuery.noConflict() only when the text form of $ is shorter than 100 characters.
        RegisterScriptBlock("jQueryNoConflict", "if(($+"""").length<100) jQuery.noConflict();")
        RegisterScriptLibrary("thickbox.js")
        RegisterScriptLibrary("UMG_thickbox.js")
        ' Declares a global uvgPath variable holding domain plus module path for use by the client
        ' scripts.
        RegisterScriptBlock("uvgPath", "var uvgPath = '" & GetDomain() & ModulePath & "';")

        DotNetNuke.UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "ThickboxCss", "<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl("Thickbox.css") & """ media=""screen"" />")
    End Sub
    ''' <summary>
    ''' When the "useIPhoneFrame" setting is exactly "True", returns a style block for the element
    ''' #UMGContainer plus ModuleId (module 42 gives #UMGContainer42) with the frame image as
    ''' background and fixed padding; otherwise returns an empty string.
    ''' </summary>
    Protected ReadOnly Property IPhoneCss() As String
        Get
            If Me.Item("useIPhoneFrame") = "True" Then
                Return "<style>#UMGContainer" & ModuleId.ToString & "{background-image:url('" & ResolveUrl("images/iphoneframe.png") & "');padding-left:131px;padding-right:114px;padding-top:30px;padding-bottom:32px}</style>"
            Else
                Return ""
            End If
        End Get
    End Property
End Class
