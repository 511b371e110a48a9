Imports System.Web.UI
Imports System
Imports System.Web
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RalroRio.DNN.Modules.Publishing.DAL
Imports DotNetNuke.Security
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.Framework
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports RalroRio.DNN.Modules.Publishing.Base

''' <summary>
''' Base for controls that show an author's profile header: name, bio, keywords, title and photo.
''' The author comes from a preset Author property or from the pfauthid request value. With neither,
''' the control hides itself.
''' </summary>
Public MustInherit Class AuthorHeaderBase
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase
    ' Typically your public variables would appear here...
    Public AuthorID As Integer = -1
    Public Authorized As Boolean = False

#Region "Controls"
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label

    '* Article Controls
    Protected WithEvents litAuthorName As System.Web.UI.WebControls.Literal
    Protected WithEvents litAuthorBio As System.Web.UI.WebControls.Literal
    Protected WithEvents litAuthorKeywords As System.Web.UI.WebControls.Literal
    Protected WithEvents litAuthorImage As System.Web.UI.WebControls.Literal
    Protected WithEvents litAuthorTitle As System.Web.UI.WebControls.Literal


    '* Image Width Control
    Protected WithEvents litAuthorImageResizepix As System.Web.UI.WebControls.Literal
    Protected WithEvents txtAuthorHiddenpix As System.Web.UI.WebControls.TextBox

    Protected WithEvents litAuthorImageResizeper As System.Web.UI.WebControls.Literal
    Protected WithEvents txtAuthorHiddenper As System.Web.UI.WebControls.TextBox
#End Region

#Region "Variables"
    Private _Author As InfoAuthor
    Public Property Author() As InfoAuthor
        Get
            Return _Author
        End Get
        Set(ByVal value As InfoAuthor)
            _Author = value
        End Set
    End Property
#End Region

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Request.Params searches the query string, form, cookies and server variables. A value
        ' that is not an integer is treated as no author ID.
        If Not Request.Params("pfauthid") Is Nothing Then
            If Not Int32.TryParse(Request.Params("pfauthid"), AuthorID) Then AuthorID = -1
        Else
            AuthorID = -1
        End If
        ' An Author assigned before Load takes precedence over pfauthid; the lookup runs only when
        ' Author is still Nothing.
        If (AuthorID > -1 Or Not Author Is Nothing) Then
            If Author Is Nothing Then
                Dim oAuthorController As New ControllerAuthor
                Author = oAuthorController.GetAuthor(AuthorID, PortalId, False)
            End If

            '* Load Module
            '*********************
            Try

                ' Literals are filled only on the first request; on postback their Text comes back
                ' from view state. The resize literals and their scripts are built on every request.
                If Not Page.IsPostBack Then

                    '* Bind Author data to literals
                    '************************************
                    BindLiteral(litAuthorName, Author.FullName)
                    BindLiteral(litAuthorBio, Author.AuthorBio)
                    BindLiteral(litAuthorKeywords, Author.Keywords)
                    BindLiteral(litAuthorTitle, Author.Title)

                    '* Bind Author Image
                    If Not litAuthorImage Is Nothing Then

                        ' The image is never added to the control tree; it is rendered to an HTML
                        ' string and placed in the literal.
                        Dim authorImage As New System.Web.UI.HtmlControls.HtmlImage
                        ' Render the image control out
                        authorImage.Border = 0

                        ' A Nothing or empty Image path leaves the literal untouched, so no img
                        ' tag is written.
                        If Not Author.Image Is Nothing Then
                            If Author.Image.Length > 0 Then
                                authorImage.Visible = True
                                authorImage.Src = Author.Image
                            Else
                                authorImage.Visible = False
                            End If
                        Else
                            authorImage.Visible = False
                        End If

                        ' Set the text of the literal control to render to
                        If authorImage.Visible Then litAuthorImage.Text = Common.RenderControl(authorImage)

                    End If
                End If

                    '****************************************************
                    '* Bind Author Image Resize
                    If Not litAuthorImageResizeper Is Nothing Then

                        ' Percent variant: the hidden textbox's Width is read as a percentage of
                        ' the container's width.
                        Dim UserImageshowper As String = ""
                        Dim imageTilesUrl As String = ""

                        If Not txtAuthorHiddenper Is Nothing Then
                            ' Width.Value is a Double, so the width must be whole; Int32.Parse
                            ' rejects a string such as "50.5". Example: Width 40 with a 600px
                            ' container gives 600 * 40 / 100 = 240, sent as &width=240.
                            Dim imageWidthper As Integer = Int32.Parse(txtAuthorHiddenper.Width.Value.ToString)
                            UserImageshowper = imageWidthper.ToString

                            Dim authorimagewidthper As New System.Web.UI.HtmlControls.HtmlImage
                            ' Render the image control out
                            authorimagewidthper.Border = 0
                            authorimagewidthper.ID = "AuthorImageper" & ModuleId.ToString

                            Dim authorimageJSper As String

                            ' The function name carries ModuleId so several modules on one page do
                            ' not overwrite each other's functions. The computed width is capped
                            ' at the container's scrollWidth before the resize handler URL is
                            ' built.
                            authorimageJSper = " function LoadImageper" & ModuleId.ToString & "(imageID,imageUrl,imageWidth){var Element_images_container;Element_images_container = document.getElementById(imageID).parentNode;FullImageContainerWidth = Element_images_container.scrollWidth; imageWidth = FullImageContainerWidth * imageWidth / 100;     imageWidth = parseInt(imageWidth) ;var CatImage = document.getElementById(imageID); var dimensionParams = ''; if(imageWidth > FullImageContainerWidth) {dimensionParams = ""&width="" + FullImageContainerWidth;}else{dimensionParams = ""&width="" + imageWidth; }  CatImage.src = '" & ResolveUrl("~/DesktopModules/Ralroriopublish/resources/handlers/imageResize.ashx") & "?image=' + imageUrl +""&portalID=" & PortalId.ToString & """+ dimensionParams;}"
                            ' The call comes before the function declaration in the same script
                            ' block, which works because JavaScript hoists function declarations.
                            ' The key differs from the one used for the pixel script below, because
                            ' ClientScriptManager keeps only the first registration with a given
                            ' type and key.
                            If Not String.IsNullOrEmpty(Author.Image) Then Page.ClientScript.RegisterStartupScript(Page.GetType, "imageLoad" & ModuleId.ToString, "LoadImageper" & ModuleId.ToString & "('AuthorImageper" & ModuleId.ToString & "','" & HttpUtility.JavaScriptStringEncode(Author.Image) & "','" & UserImageshowper & "'); " & authorimageJSper, True)


                            ' The container div must be rendered, because the script takes it as
                            ' the image's parent to measure scrollWidth.
                            If Not Author.Image Is Nothing Then
                                If Author.Image.Length > 0 Then
                                    authorimagewidthper.Visible = True
                                Else
                                    authorimagewidthper.Visible = False
                                End If
                            Else
                                authorimagewidthper.Visible = False
                            End If

                            ' Set the text of the literal control to render to
                            If authorimagewidthper.Visible Then litAuthorImageResizeper.Text = "<div id=""Author_Image_Container_per"" style=""display:block;"">" & Common.RenderControl(authorimagewidthper) & "</div>"
                        End If

                    End If
                    '********************************************

                    '* Bind Author Image Resize
                    If Not litAuthorImageResizepix Is Nothing Then

                        Dim UserImageshow As String = ""
                        Dim imageTilesUrl As String = ""

                        If Not txtAuthorHiddenpix Is Nothing Then
                            ' Pixel variant: the width is taken as pixels and capped at the
                            ' container width. Example: 800 with a 600px container requests
                            ' &width=600.
                            Dim imageWidth As Integer = Int32.Parse(txtAuthorHiddenpix.Width.Value.ToString)
                            UserImageshow = imageWidth.ToString

                            Dim authorImageWidth As New System.Web.UI.HtmlControls.HtmlImage
                            ' Render the image control out
                            authorImageWidth.Border = 0
                            authorImageWidth.ID = "AuthorImagepix" & ModuleId.ToString

                            Dim authorimageJS As String
                            authorimageJS = " function LoadImagepix" & ModuleId.ToString & "(imageID,imageUrl,imageWidth){var Element_images_container;Element_images_container = document.getElementById(imageID).parentNode;FullImageContainerWidth = Element_images_container.scrollWidth;var CatImage = document.getElementById(imageID); var dimensionParams = ''; if(imageWidth > FullImageContainerWidth) {dimensionParams = ""&width="" + FullImageContainerWidth;}else{dimensionParams = ""&width="" + imageWidth; }  CatImage.src = '" & ResolveUrl("~/DesktopModules/Ralroriopublish/resources/handlers/imageResize.ashx") & "?image=' + imageUrl +""&portalID=" & PortalId.ToString & """+ dimensionParams;}"

                            ' A key distinct from the percent script's is used, so both scripts
                            ' are kept when both literals are declared.
                            If Not String.IsNullOrEmpty(Author.Image) Then Page.ClientScript.RegisterStartupScript(Page.GetType, "imageLoadpix" & ModuleId.ToString, "LoadImagepix" & ModuleId.ToString & "('AuthorImagepix" & ModuleId.ToString & "','" & HttpUtility.JavaScriptStringEncode(Author.Image) & "','" & UserImageshow & "'); " & authorimageJS, True)


                            If Not Author.Image Is Nothing Then
                                If Author.Image.Length > 0 Then
                                    authorImageWidth.Visible = True
                                Else
                                    authorImageWidth.Visible = False
                                End If
                            Else
                                authorImageWidth.Visible = False
                            End If

                            ' Set the text of the literal control to render to
                            If authorImageWidth.Visible Then litAuthorImageResizepix.Text = "<div id=""Author_Image_Container_pix"" style=""display:block;"">" & Common.RenderControl(authorImageWidth) & "</div>"
                        End If
                    End If

                If Not Page.IsPostBack Then
                    '* Required to force Meta Language to be rendered on module
                    Me.DataBind()

                End If
            Catch ex As Exception
                ' Any failure while binding is reported through the platform's module load
                ' exception handling, not rethrown.
                ProcessModuleLoadException("Error: Unable to load the Article Detail page.", Me, ex)
            End Try
        Else
            ' With no author ID and no preset Author, nothing is rendered.
            Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Controls missing from a derived control's markup stay Nothing, so binding skips them.
    ''' </summary>
    Private Sub BindLiteral(ByVal aLiteral As System.Web.UI.WebControls.Literal, ByVal text As String)
        If aLiteral Is Nothing = False Then
            aLiteral.Text = text
        End If
    End Sub

    ''' <summary>
    ''' Like BindLiteral, this is a no-op when the hyperlink is not declared.
    ''' </summary>
    Private Sub BindLink(ByVal aLink As System.Web.UI.WebControls.HyperLink, ByVal text As String, ByVal url As String)
        If aLink Is Nothing = False Then
            aLink.Text = text
            aLink.NavigateUrl = url
        End If
    End Sub

    ''' <summary>
    ''' CType throws InvalidCastException when the hosting page is not a CDefault.
    ''' </summary>
    Public ReadOnly Property BasePage() As CDefault
        Get
            Return CType(Me.Page, CDefault)
        End Get
    End Property


#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' Uses the ArticleDetail resource file, so localized strings are shared with that view.
        LocalResourceFile = ResolveUrl(PathToArticleDetail & "App_LocalResources/ArticleDetail")
    End Sub

#End Region

End Class
