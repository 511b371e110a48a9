Imports System.Text
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Utilities

Public MustInherit Class CloudCarousel
    Inherits DisplayCtlBase


    ''' <summary>
    ''' Cache for PhotosToDisplay, filled on first read and shared by Background and DataHtml.
    ''' </summary>
    Private _photos As ArrayList

    ''' <summary>
    ''' Builds the slide list once. It collects photos from every album returned by ListAlbums(0),
    ''' keeps only slides or items with HTML content, optionally shuffles them, then trims to the
    ''' configured maximum.
    ''' </summary>
    Private ReadOnly Property PhotosToDisplay() As ArrayList
        Get
            If _photos Is Nothing Then
                Dim objPhotos As New ArrayList
                _photos = New ArrayList
                Dim objAlbums As ArrayList = ListAlbums(0)
                Dim k As Integer
                For k = 0 To objAlbums.Count - 1
                    Dim objAlbum As AlbumInfo = CType(objAlbums(k), AlbumInfo)
                    If objAlbum.Photos > 0 Then
                        'Get a list of photos for this album
                        Dim objList As ArrayList = ListPhotos(objAlbum.ItemId, 1, False)
                        'Cycle backwards through the list to remove non-media
                        Dim i As Integer = objList.Count - 1
                        ' Walking backwards lets RemoveAt drop an item without shifting the
                        ' indices still to be visited.
                        Do While i >= 0
                            Dim objPhoto As PhotoInfo = CType(objList(i), PhotoInfo)
                            ' An item is removed only when it is neither a Slide nor carries
                            ' HtmlContent; either condition alone keeps it.
                            If objPhoto.MediaType <> MediaType.Slide And objPhoto.HtmlContent = "" Then
                                objList.RemoveAt(i)
                            End If
                            i -= 1
                        Loop
                        objPhotos.AddRange(objList)
                    End If
                Next

                Dim intMaxSlides As Integer = Utility.SafeToInt(Me("CC_MaxSlides"))
                Dim strChooseSlides As String = Me("CC_ChooseSlides")
                ' Random draws without replacement: each pass moves one randomly chosen photo from
                ' objPhotos to _photos, giving a shuffle of all collected photos. Any other
                ' setting keeps album order.
                If strChooseSlides = "Random" Then
                    Dim rn As New Random()
                    Dim intRandom As Integer
                    While objPhotos.Count > 0
                        intRandom = rn.Next(objPhotos.Count)
                        _photos.Add(objPhotos(intRandom))
                        objPhotos.RemoveAt(intRandom)
                    End While
                Else
                    _photos = objPhotos
                End If

                ' A maximum of 0 or less means no limit. With a maximum of 5 and 8 photos,
                ' RemoveRange drops 3 items starting at index 5.
                If intMaxSlides > 0 And intMaxSlides < _photos.Count Then
                    _photos.RemoveRange(intMaxSlides, _photos.Count - intMaxSlides)
                End If
            End If
            Return _photos
        End Get
    End Property

    Private _clickEvent As String = ""
    Private ReadOnly Property ClickEvent() As String
        Get
            ' The setting is read once and cached, and an empty value falls back to "lightbox".
            If _clickEvent = "" Then
                _clickEvent = Me("CC_clickEvent")
                If _clickEvent = "" Then _clickEvent = "lightbox"
            End If
            Return _clickEvent
        End Get
    End Property

    ''' <summary>
    ''' HTML-encodes text for a single-quoted attribute; the extra replacement turns apostrophes
    ''' into &amp;#39; so they cannot end the attribute.
    ''' </summary>
    Private Shared Function HtmlAttributeSafe(ByVal s As String) As String
        Return System.Web.HttpUtility.HtmlEncode(s).Replace("'", "&#39;")
    End Function

    ''' <summary>
    ''' Escapes backslashes, both quote kinds, CR and LF so the text can sit inside a JavaScript
    ''' string literal. Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function JsStringSafe(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

#Region " Web Form Designer Generated Code "

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the first slide's full image URL when CC_background is "True", otherwise an empty
    ''' string. It reads the same cached list that DataHtml shortens, so it must be read before
    ''' DataHtml for the first slide to be the background.
    ''' </summary>
    Public ReadOnly Property Background() As String
        Get
            Dim colPhotos As ArrayList = PhotosToDisplay
            If colPhotos.Count < 1 Then Return ""

            If Me("CC_background") = "True" Then
                Dim objPhoto As PhotoInfo = CType(colPhotos(0), PhotoInfo)
                Dim strImageUrl As String = ""
                Dim strThumbUrl As String = ""
                Dim strLinkUrl As String = ""
                FormatedFilePaths(objPhoto, strImageUrl, strThumbUrl, strLinkUrl)
                Return strImageUrl
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property DataHtml() As String
        Get
            Dim colPhotos As ArrayList = PhotosToDisplay
            If Me("CC_background") = "True" Then
                ' This RemoveAt changes the cached PhotosToDisplay list itself, which keeps the
                ' background slide out of the carousel. Each further read of DataHtml drops one
                ' more item.
                If colPhotos.Count > 0 Then colPhotos.RemoveAt(0)
            End If

            Dim str As New StringBuilder()

            Dim intIndex As Integer
            For intIndex = 0 To colPhotos.Count - 1
                Dim objPhoto As PhotoInfo = CType(colPhotos(intIndex), PhotoInfo)

                Dim strImageUrl As String = ""
                Dim strThumbUrl As String = ""
                Dim strLinkUrl As String = ""
                FormatedFilePaths(objPhoto, strImageUrl, strThumbUrl, strLinkUrl)
                Dim strSafeLink As String = objPhoto.SafeLink

                Dim dtDate As Date
                ' A TakenDate of Date.MinValue counts as unset and falls back to CreatedDate.
                If objPhoto.TakenDate <> Date.MinValue Then
                    dtDate = objPhoto.TakenDate
                Else : dtDate = objPhoto.CreatedDate
                End If
                Dim strDate As String = dtDate.ToShortDateString & " " & dtDate.ToLongTimeString

                str.Append(vbNewLine)
                Dim targetUrl As String = ""
                If ClickEvent = "lightbox" Then
                    ' The target is spliced into a single-quoted href: it closes href and opens an
                    ' onclick attribute that calls hs.expand with this module's id as slideshow
                    ' group, and the quote appended below closes onclick. The title is
                    ' HTML-encoded, escaped for the script string, then HTML-encoded again, since
                    ' the browser decodes the attribute before running the script.
                    targetUrl = strImageUrl & "' onclick='return hs.expand(this, {slideshowGroup: " & _
                    ModuleId.ToString & ", captionText:""" & HtmlAttributeSafe(JsStringSafe(HtmlAttributeSafe(objPhoto.Title))) & """})"
                ElseIf ClickEvent = "link" Then
                    targetUrl = strSafeLink
                ElseIf ClickEvent = "rawfile" Then
                    'Return the with a hyperlink pointing to the raw file (if available)
                    If objPhoto.ResName <> "" Then
                        ' The raw-file link goes through SafeDownload.aspx and, by the same
                        ' splicing, adds target='_blank'. Photos with no ResName get no target.
                        targetUrl = ModulePath & "SafeDownload.aspx?portalId=" & PortalSettings.PortalId.ToString & _
                        "&DownloadId=" & objPhoto.ItemId.ToString & _
                        "' target='_blank"
                    End If
                End If
                ' A click mode that yields no target, such as an unknown mode or a missing raw
                ' file, gets a link that does nothing.
                If targetUrl = "" Then targetUrl = "javascript:void(0);"
                str.Append("<a href='" & targetUrl & "'>")
                str.Append("<img class='cloudcarousel' title='" & HtmlAttributeSafe(objPhoto.Title) & "' alt='" & HtmlAttributeSafe(objPhoto.Description) & "' " & _
                "src='" & strThumbUrl & "' border='0' />")
                str.Append("</a>")
                str.Append(vbNewLine)
            Next
            Return str.ToString
        End Get
    End Property

    ''' <summary>
    ''' Builds the carousel options as name:value pairs, each followed by ", ", and settings left
    ''' empty are omitted. Values other than autoRotate are inserted unquoted, so they must already
    ''' be valid script literals.
    ''' </summary>
    Public ReadOnly Property Params() As String
        Get
            Dim str As New StringBuilder()
            Dim s As String

            ' Mouse wheel and bring-to-front stay on unless the setting is exactly "False", so an
            ' unset value enables them.
            If Me("CC_mouseWheel") <> "False" Then
                str.Append("mouseWheel:true, ")
            End If

            If Me("CC_bringToFront") <> "False" Then
                str.Append("bringToFront:true, ")
            End If

            s = Me("CC_minScale")
            If s <> "" Then str.Append("minScale:" & s & ", ")

            s = Me("CC_reflHeight")
            If s <> "" Then str.Append("reflHeight:" & s & ", ")

            s = Me("CC_reflGap")
            If s <> "" Then str.Append("reflGap:" & s & ", ")

            s = Me("CC_reflOpacity")
            If s <> "" Then str.Append("reflOpacity:" & s & ", ")

            s = Me("CC_xPos")
            If s <> "" Then
                ' Without an explicit centre, half the gallery size is used, formatted with the
                ' invariant culture so a width of 501 gives "250.5" whatever the server locale.
                str.Append("xPos:" & s & ", ")
            Else : str.Append("xPos:" & (GalleryWidth / 2).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", ")
            End If

            s = Me("CC_yPos")
            If s <> "" Then
                str.Append("yPos:" & s & ", ")
            Else : str.Append("yPos:" & (GalleryHeight / 2).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", ")
            End If

            s = Me("CC_xRadius")
            If s <> "" Then str.Append("xRadius:" & s & ", ")

            s = Me("CC_yRadius")
            If s <> "" Then str.Append("yRadius:" & s & ", ")

            s = Me("CC_speed")
            If s <> "" Then str.Append("speed:" & s & ", ")

            s = Me("CC_autoRotate")
            If s <> "" Then str.Append("autoRotate:'" & s & "', ")

            s = Me("CC_autoRotateDelay")
            If s <> "" Then str.Append("autoRotateDelay:" & s & ", ")

            Return str.ToString
        End Get
    End Property

    ''' <summary>
    ''' Default property, so every Me("CC_...") lookup in this class passes through it. In a
    ''' personal gallery with a non-negative UserId the key gets the id appended, so "CC_speed" for
    ''' user 12 becomes "CC_speed12" and each user keeps separate settings.
    ''' </summary>
    Default Public Overloads ReadOnly Property ModuleUserSetting(ByVal key As String) As String
        Get
            If GalleryMode = RunMode.PersonalGallery Then
                If UserId >= 0 Then key &= UserId.ToString
            End If
            Return MyBase.ModuleUserSetting(key)
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RegisterScriptLibrary("jquery.min.js")
        RegisterScriptLibrary("jquery.mousewheel.min.js")
        RegisterScriptLibrary("cloud-carousel.1.0.5.min.js")

        ClientAPI.RegisterClientScriptBlock(Page, "CloudCarousel", "<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl("css/CloudCarousel/CloudCarousel.css") & """ />")

        ' The Highslide styles, scripts, modulePath variable and pnlHighslide are set up only in
        ' lightbox mode, the only mode whose links call hs.expand.
        If ClickEvent = "lightbox" Then
            RegisterCssStyle(ResolveUrl("css/highslide/highslide.css"))
            RegisterCssStyle(ResolveUrl("css/highslide/UMGAppearance/default.css"))
            RegisterScriptLibrary("highslide-full.js")
            RegisterScriptLibrary("highslide-bridge.js")
            RegisterScriptBlock("modulePath", "var modulePath='" & ModulePath & "';")
            pnlHighslide.Visible = True
        End If
    End Sub

End Class
