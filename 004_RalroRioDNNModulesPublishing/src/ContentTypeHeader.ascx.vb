' Renders a header for a publishing content type, showing its name, description, keywords, title
' and icon. The type comes from the pfContentTypeid query parameter or is preset through
' ContentType. Page_Load resolves and loads the type, binds the text literals on the first request
' only and, on every request, emits icon markup plus a startup script. That script asks an
' image-resize handler for a copy sized to the container, as a percentage or a pixel cap read from
' hidden text boxes' widths. With no type the control is hidden, and load errors go to DNN's
' module exception handling.
Imports RalroRio.DNN.Modules.Publishing.DAL
Imports RalroRio.DNN.Modules.Publishing.Base
Public MustInherit Class ContentTypeHeaderBase
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' -1 means no content type id was supplied or it did not parse.
    ''' </summary>
    Public ContentTypeID As Integer = -1
    Public Authorized As Boolean = False
    ''' <summary>
    ''' Can be set before Load; Page_Load then uses it instead of loading by ContentTypeID, even
    ''' when the query parameter is absent.
    ''' </summary>
    Public Property ContentType As InfoContentType

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Request.Params("pfContentTypeid") Is Nothing Then
            ' A present but non-numeric value such as "abc" resets the id to -1.
            If Not Integer.TryParse(Request.Params("pfContentTypeid"), ContentTypeID) Then ContentTypeID = -1

        Else
            ContentTypeID = -1
        End If
        ' Shown when there is an id of 0 or more or a preset ContentType; otherwise the whole
        ' control is hidden.
        If ContentTypeID > -1 Or Not Me.ContentType Is Nothing Then
            If Me.ContentType Is Nothing Then
                Dim ct As New DAL.ControllerContentType
                ' If this returns Nothing, the member accesses below throw and end in the Catch.
                Me.ContentType = ct.GetContentType(ContentTypeID, Me.PortalId)

            End If
            Try

                ' Binding happens only on the first request; on postback the literals keep the
                ' text restored from ViewState. The resize literals and their scripts are built on
                ' every request.
                If Not Page.IsPostBack Then

                    BindLiteral(litContentTypeName, ContentType.Name)
                    BindLiteral(litContentTypeDescription, ContentType.Description)
                    BindLiteral(litContentTypeKeywords, ContentType.Keywords)
                    BindLiteral(litContentTypeTitle, ContentType.Title)

                    ' The plain icon is rendered to HTML only when IconFile is non-empty;
                    ' otherwise the literal keeps its markup text.
                    If Not litContentTypeImage Is Nothing Then
                        Dim img As New System.Web.UI.HtmlControls.HtmlImage
                        img.Border = 0
                        If Not ContentType.IconFile Is Nothing Then
                            If ContentType.IconFile.Length > 0 Then
                                img.Visible = True
                                img.Src = ContentType.IconFile
                            Else
                                img.Visible = False
                            End If
                        Else
                            img.Visible = False
                        End If
                        If img.Visible Then litContentTypeImage.Text = Common.RenderControl(img)
                    End If
                End If

                    If Not litContentTypeImageResizeper Is Nothing Then
                        Dim maxper As String = ""
                        Dim maxpix As String = ""
                        If Not txtContentTypeHiddenper Is Nothing Then
                            Dim wt11 As System.Web.UI.WebControls.Unit
                            Dim dw1 As Double
                            Dim iw1 As Integer
                            ' The hidden text box's Width carries the percentage. Integer.Parse
                            ' needs a whole number, so a width such as 50.5 throws and ends in the
                            ' Catch below.
                            wt11 = txtContentTypeHiddenper.Width
                            dw1 = wt11.Value
                            iw1 = Integer.Parse(dw1.ToString)
                            maxper = iw1.ToString

                            Dim imgnew As New System.Web.UI.HtmlControls.HtmlImage
                            imgnew.Border = 0
                            imgnew.ID = "ContentTypeImageper" & ModuleId.ToString

                            Dim scriptstring1 As String
                            ' The client function scales the container's scrollWidth by the
                            ' percentage and caps it at the container width. For example,
                            ' container 800 and 50 gives width=400, and the image is then pointed
                            ' at the resize handler with the image path, portal id and width.
                            scriptstring1 = " function LoadImageper" & ModuleId.ToString & "(imageID,imageUrl,imageWidth){" & "var Element_images_container;" & "Element_images_container = document.getElementById(imageID).parentNode;" & "FullImageContainerWidth = Element_images_container.scrollWidth; " & "imageWidth = FullImageContainerWidth * imageWidth / 100; " & "    imageWidth = parseInt(imageWidth) ;" & "var ContentTypeImage = document.getElementById(imageID); " & "var dimensionParams = ''; " & "if(imageWidth > FullImageContainerWidth) {" & "dimensionParams = ""&width="" + FullImageContainerWidth;" & "}else{" & "dimensionParams = ""&width="" + imageWidth; " & "} " & " ContentTypeImage.src = '" & ResolveUrl("~/DesktopModules/Ralroriopublish/resources/handlers/imageResize.ashx") & "?image=' + imageUrl +""&portalID=" & PortalId.ToString & """+ dimensionParams;}"

                            ' The key includes ModuleId so several instances on one page register
                            ' separate scripts. The call comes before the function declaration in
                            ' the same script block, which works because JavaScript hoists
                            ' function declarations.
                            If Not String.IsNullOrEmpty(ContentType.IconFile) Then Page.ClientScript.RegisterStartupScript(Page.GetType(), "imageLoad" & ModuleId.ToString, "LoadImageper" & ModuleId.ToString & "('ContentTypeImageper" & ModuleId.ToString & "','" & ContentType.IconFile & "','" & maxper & "'); " & scriptstring1, True)

                            If Not ContentType.IconFile Is Nothing Then
                                If ContentType.IconFile.Length > 0 Then
                                    imgnew.Visible = True
                                Else
                                    imgnew.Visible = False
                                End If
                            Else
                                imgnew.Visible = False
                            End If
                            ' The script takes this container as the image's parent, and the
                            ' startup script runs after the markup is rendered.
                            If imgnew.Visible Then litContentTypeImageResizeper.Text = "<div id=""ContentType_Image_Container_per"" style=""display:block;"">" & Common.RenderControl(imgnew) & "</div>"

                        End If
                    End If

                    ' Pixel variant: same flow, but the cap comes from txtContentTypeHiddenpix's
                    ' width and uses its own script key and container.
                    If Not litContentTypeImageResizepix Is Nothing Then
                        Dim maxpix As String = ""
                        Dim maxper As String = ""
                        If Not txtContentTypeHiddenpix Is Nothing Then
                            Dim wt11 As System.Web.UI.WebControls.Unit
                            Dim dw1 As Double
                            Dim iw1 As Integer
                            wt11 = txtContentTypeHiddenpix.Width
                            dw1 = wt11.Value
                            iw1 = Integer.Parse(dw1.ToString)
                            maxpix = iw1.ToString

                            Dim imgnew As New System.Web.UI.HtmlControls.HtmlImage
                            imgnew.Border = 0
                            imgnew.ID = "ContentTypeImagepix" & ModuleId.ToString

                            Dim scriptstring1 As String
                            ' No percentage step: the pixel value is used as is, but never above
                            ' the container width, so cap 600 in a 400-wide container gives
                            ' width=400. imageWidth arrives as a string and is compared
                            ' numerically.
                            scriptstring1 = " function LoadImagepix" & ModuleId.ToString & "(imageID,imageUrl,imageWidth){var Element_images_container;Element_images_container = document.getElementById(imageID).parentNode;FullImageContainerWidth = Element_images_container.scrollWidth;var ContentTypeImage = document.getElementById(imageID); var dimensionParams = ''; if(imageWidth > FullImageContainerWidth) {dimensionParams = ""&width="" + FullImageContainerWidth;}else{dimensionParams = ""&width="" + imageWidth; } " & " ContentTypeImage.src = '" & ResolveUrl("~/DesktopModules/Ralroriopublish/resources/handlers/imageResize.ashx") & "?image=' + imageUrl +""&portalID=" & PortalId.ToString & """+ dimensionParams;}"

                            If Not String.IsNullOrEmpty(ContentType.IconFile) Then Page.ClientScript.RegisterStartupScript(Page.GetType(), "imageLoadpix" & ModuleId.ToString, "LoadImagepix" & ModuleId.ToString & "('ContentTypeImagepix" & ModuleId.ToString & "','" & ContentType.IconFile & "','" & maxpix & "'); " & scriptstring1, True)
                            If Not ContentType.IconFile Is Nothing Then
                                If ContentType.IconFile.Length > 0 Then
                                    imgnew.Visible = True
                                Else
                                    imgnew.Visible = False
                                End If
                            Else
                                imgnew.Visible = False
                            End If
                            If imgnew.Visible Then litContentTypeImageResizepix.Text = "<div id=""ContentType_Image_Container_pix"" style=""display:block;"">" & Common.RenderControl(imgnew) & "</div>"

                        End If
                    End If

                ' Data binding runs only on the first request, matching the literal binding above,
                ' so postbacks keep ViewState values.
                If Not Page.IsPostBack Then
                    Me.DataBind()

                End If
            Catch exc As Exception
                ' The exception is shown through DNN's module error handling rather than failing
                ' the whole page.
                DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException("Error: Unable to load the Article Detail page.", Me, exc, True)
            End Try
        Else
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Skips literals that are Nothing, so a derived control's markup may leave out any of them.
    ''' </summary>
    Private Sub BindLiteral(ByVal aLiteral As Web.UI.WebControls.Literal, ByVal text As String)

        If Not aLiteral Is Nothing Then

            aLiteral.Text = text

        End If

    End Sub

    ''' <summary>
    ''' Same Nothing check for hyperlinks, setting both text and target.
    ''' </summary>
    Private Sub BindLink(ByVal aLink As Web.UI.WebControls.HyperLink, ByVal text As String, ByVal url As String)

        If Not aLink Is Nothing Then
            aLink.Text = text
            aLink.NavigateUrl = url

        End If


    End Sub
    Public ReadOnly Property BasePage() As DotNetNuke.Framework.CDefault
        Get
            ' Throws InvalidCastException if the hosting page is not a DNN CDefault page.
            Return CType(Me.Page, DotNetNuke.Framework.CDefault)
        End Get
    End Property
    <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' Localized strings for this control come from the ArticleDetail resources under
        ' PathToArticleDetail.
        LocalResourceFile = Me.ResolveUrl(Common.PathToArticleDetail & "App_LocalResources/ArticleDetail")
    End Sub

End Class
