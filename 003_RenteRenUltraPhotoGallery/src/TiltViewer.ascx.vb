' Serves a gallery to a Flash tilt viewer by shaping the XML that the base class builds and by
' assembling the viewer's flash-variable string. XmlGalleryNode moves the photo elements under a
' new "photos" element, and XmlPhotoNode gives each photo its source, thumbnail, link attributes
' and title and description children. XmlAlbumNode adds nothing. MyFlashVars combines XmlPath, the
' first album's maximum photo width and the module settings written by the appearance form, and
' caches the result for the life of the control. On first load, if the viewer's .swf file is
' missing, the player panel is replaced by a not-installed panel.
Imports RenteRen.UltraPhotoGallery.Presentation
Imports System.Xml
Imports DotNetNuke
Imports Affirma.ThreeSharp
Imports Affirma.ThreeSharp.Model
Imports Affirma.ThreeSharp.Query
Imports System.IO
Imports System.Text


Public MustInherit Class TiltViewer

    Inherits FlashGalleryBase

    Protected pnlNotInstalled As Global.System.Web.UI.WebControls.Panel
    Protected pnlTiltViewer As Global.System.Web.UI.WebControls.Panel

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Quotes are stripped, not escaped: It's "new" becomes Its new. In VB an empty string also
    ''' equals Nothing, so both return "".
    ''' </summary>
    Private Function SafeString(ByVal input As String) As String
        If input = Nothing Then
            Return ""
        Else
            Return input.Replace("'", "").Replace("""", "")
        End If
    End Function


    ''' <summary>
    ''' The element's parent is taken as the XmlDocument, so objElement is expected to be the
    ''' document's root element.
    ''' </summary>
    Protected Overrides Sub XmlGalleryNode(ByVal objElement As System.Xml.XmlElement)
        Dim objDocument As XmlDocument = objElement.ParentNode
        Dim objCatElement As XmlElement = objDocument.CreateElement("photos")
        objElement.AppendChild(objCatElement)

        ' AppendChild moves an existing node rather than copying it, so each photo ends up only
        ' under the new "photos" element.
        Dim allPhotos As XmlNodeList = objElement.SelectNodes("photo")
        For i As Integer = 0 To allPhotos.Count - 1
            objCatElement.AppendChild(allPhotos(i))
        Next

    End Sub

    Protected Overrides Sub XmlAlbumNode(ByVal objElement As System.Xml.XmlElement, ByVal objAlbumInfo As AlbumInfo)

    End Sub

    ''' <summary>
    ''' FormatedFilePaths fills ImageUrl and ThumbUrl, which start empty. The full image URL is
    ''' written twice, as "src" and as "imageurl".
    ''' </summary>
    Protected Overrides Sub XmlPhotoNode(ByVal objElement As System.Xml.XmlElement, ByVal objPhotoInfo As PhotoInfo)
        Dim ImageUrl As String = ""
        Dim ThumbUrl As String = ""
        FormatedFilePaths(objPhotoInfo, ImageUrl, ThumbUrl, "")
        objElement.SetAttribute("src", ImageUrl)
        objElement.SetAttribute("tnSrc", ThumbUrl)

        objElement.SetAttribute("id", objPhotoInfo.ItemId.ToString)
        objElement.SetAttribute("title", objPhotoInfo.Title)
        objElement.SetAttribute("imageurl", ImageUrl)
        objElement.SetAttribute("linkurl", objPhotoInfo.SafeLink)

        Dim objDocument As XmlDocument = objElement.OwnerDocument
        ' The title appears both as an attribute and as child-element text. InnerText escapes XML
        ' special characters in the title and description.
        Dim objCatElement As XmlElement = objDocument.CreateElement("title")
        objCatElement.InnerText = objPhotoInfo.Title

        Dim objCatElementDE As XmlElement = objDocument.CreateElement("description")
        objCatElementDE.InnerText = objPhotoInfo.Description
        objElement.AppendChild(objCatElement)
        objElement.AppendChild(objCatElementDE)
    End Sub

    Private _myFlashVars As String = ""
    Protected ReadOnly Property MyFlashVars() As String
        Get
            ' An empty string means the value has not been built yet. After the first read the
            ' cached string is returned, so settings changed later in the same request are not
            ' picked up.
            If _myFlashVars = "" Then

                Dim objFlashVars As New StringBuilder
                objFlashVars.Append("useFlickr=false&xmlURL=" & XmlPath)

                ' maxJPGSize is sent only when the module has an album, and the first album's
                ' width applies to the whole viewer.
                Dim MaxPhotoWidth As Integer = -1
                Dim objAlbumInfo As AlbumInfo = AlbumController.GetFirst(ModuleId)
                If Not objAlbumInfo Is Nothing Then
                    MaxPhotoWidth = objAlbumInfo.MaxPhotoWidth
                    objFlashVars.Append("&maxJPGSize=" & MaxPhotoWidth.ToString)
                End If

                ' Rows and Columns are passed only when they are positive, so a missing or zero
                ' setting leaves the viewer's default. BackColor gets a 0x prefix: a setting of
                ' FF0000 is sent as backColor=0xFF0000.
                Dim Rows As Integer = Utility.SafeParse(Me("Rows"))
                Dim Columns As Integer = Utility.SafeParse(Me("Columns"))
                Dim strBackColor As String = Me("BackColor")
                Dim strUseReloadButton As String = Me("UseReloadButton")
                Dim strLinkLabel As String = Me("LinkLabel")
                If Rows > 0 Then
                    objFlashVars.Append("&rows=" & Rows.ToString)
                End If
                If Columns > 0 Then
                    objFlashVars.Append("&columns=" & Columns.ToString)
                End If
                If strBackColor <> "" Then
                    objFlashVars.Append("&backColor=0x" & strBackColor)
                End If

                If strUseReloadButton <> "" Then
                    objFlashVars.Append("&useReloadButton=" & strUseReloadButton)
                End If

                ' linkLabel is always sent, defaulting to "Open" when no label is set.
                If strLinkLabel = "" Then
                    strLinkLabel = "Open"
                End If
                objFlashVars.Append("&linkLabel=" & strLinkLabel)

                _myFlashVars = objFlashVars.ToString
            End If
            Return _myFlashVars
        End Get
    End Property

    ''' <summary>
    ''' The check for the player file runs only on the first request, not on postbacks.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Page.IsPostBack Then
            Return
        End If

        If IO.File.Exists(Server.MapPath("~/DesktopModules/UltraMediaGallery/TiltViewer.swf")) = False Then
            pnlTiltViewer.Visible = False
            pnlNotInstalled.Visible = True
        End If

    End Sub

End Class
