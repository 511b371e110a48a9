Imports DotNetNuke
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports System.Configuration
Imports DotNetNuke.Services

Public MustInherit Class PhotoStack
    Inherits DisplayCtlBase

#Region " Properties "
    ''' <summary>
    ''' Builds markup for each album from ListAlbums(0) that has at least one photo. Each album
    ''' becomes a ps_album block holding the logo image, an HTML-encoded title and description, and
    ''' a hidden ps_images block with one img per photo. Albums with zero photos produce nothing, so
    ''' if none has photos the result is an empty string.
    ''' </summary>
    Public ReadOnly Property DataHtml() As String
        Get
            Dim albums As New ArrayList
            Dim html As System.Text.StringBuilder
            albums = ListAlbums(0)
            html = New System.Text.StringBuilder
            For i As Integer = 0 To albums.Count - 1
                Dim album As AlbumInfo = CType(albums(i), AlbumInfo)
                If album.Photos > 0 Then
                    html.Append("<div class='ps_album'>")
                    Dim strLogoURL As String
                    ' A logo that is not already a URL is treated as a file name in the "/tn/"
                    ' folder under the album's ServerPath_Left inside the portal home directory. A
                    ' full URL is used unchanged.
                    If Not Utility.IsURL(album.Logo) Then
                        strLogoURL = PortalSettings.HomeDirectory + album.ServerPath_Left + "/tn/" + album.Logo
                    Else
                        strLogoURL = album.Logo
                    End If

                    html.Append("<img src='" + strLogoURL + "' alt='' />")
                    html.Append("<div class='ps_desc'><h2>" + System.Web.HttpUtility.HtmlEncode(album.Title) + "</h2>")
                    html.Append("<span>" + System.Web.HttpUtility.HtmlEncode(album.Description) + "</span>")
                    html.Append("</div>")
                    html.Append("<div class='ps_images' style='display:none;'>")
                    Dim photos As ArrayList = ListPhotos(album.ItemId, 0, False)

                    For j As Integer = 0 To photos.Count - 1
                        Dim photo As PhotoInfo = CType(photos(j), PhotoInfo)
                        Dim strServerPath As String = ""
                        Dim strPhotoPath As String = ""
                        Dim strURL As String = ""
                        ' FormatedFilePaths fills the three strings by reference, and only
                        ' strServerPath is written into the markup.
                        FormatedFilePaths(photo, strServerPath, strPhotoPath, strURL)
                        ' Each photo's path goes into alt while src stays empty, so this markup by
                        ' itself makes the browser load none of these images. A CR LF pair
                        ' separates the entries.
                        html.Append("<img alt='" + strServerPath + "' src='' >")
                        html.Append(Chr(13) + Chr(10))
                    Next
                    html.Append("</div>")
                    html.Append("</div>")
                End If
            Next
            Return html.ToString
        End Get
    End Property
#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Get the Module Setting of current user by key
    ''' </summary>
    Default Public Overloads ReadOnly Property ModuleUserSetting(ByVal key As String) As String
        Get
            ' In personal gallery mode each user's settings are stored under the key with the user
            ' ID appended. For example, key "PageSize" for user 5 reads "PageSize5". Other modes
            ' share the single unsuffixed key.
            If GalleryMode = RunMode.PersonalGallery Then
                Return ModuleSetting(key & UserId.ToString)
            Else
                Return ModuleSetting(key)
            End If
        End Get
    End Property

#End Region

#Region "Base Method Implementations"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        RegisterScriptLibrary("jquery.min.js")
        RegisterScriptLibrary("jquery.easing.1.3.js")
        ' Both jQuery files and the stylesheet link are registered on every load, postbacks
        ' included. ResolveUrl turns the stylesheet path into one relative to this control's
        ' location.
        UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "PhotoStack", "<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl("css/PhotoStack/PhotoStack.css") & """ />")
    End Sub

#Region " Web Form Designer Generated Code "

    Protected WithEvents cboParentAlbum As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ucNumericPagination As NumericPagination
    Protected WithEvents lstPhotoList As System.Web.UI.WebControls.DataList
    Protected WithEvents cboPageSize As System.Web.UI.WebControls.DropDownList
    Protected pnlPageSize As System.Web.UI.WebControls.Panel
    Protected trHeader As System.Web.UI.HtmlControls.HtmlTableRow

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


#End Region


End Class
