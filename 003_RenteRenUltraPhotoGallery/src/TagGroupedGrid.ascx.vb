Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports RenteRen.Profile
Imports DotNetNuke

''' <summary>
''' User control that shows a module's media grouped by configured tags: a grid of per-tag rows, a
''' paged large list for one tag or keyword, and a client callback that returns the same groups as
''' text. Page_Load binds the grid on the first request only. After that, the click, search and
''' pager handlers switch between lstMedias and pnlLargeList. The current tag or keyword is kept in
''' ViewState so that paging postbacks can rebuild the list.
''' </summary>
Public MustInherit Class TagGroupedGrid
    Inherits DisplayCtlBase
    Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler

    ''' <summary>
    ''' Tag of the lstMedias row being bound. lstMedias_ItemDataBound sets it before binding that
    ''' row's inner list, and GetPhotoDisplay reads it as the Highslide slideshowGroup, so a
    ''' picture's slideshow only steps through images of its own row.
    ''' </summary>
    Private _tagBeingBound As String

    Public Property TagBeingBound() As String
        Get
            Return _tagBeingBound
        End Get
        Set(ByVal value As String)
            _tagBeingBound = value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so every Me("...") lookup in this class comes through here. In
    ''' personal-gallery mode the key gets the current user's id appended, giving each user separate
    ''' settings: with user 42, "TGG_Tags" is read as "TGG_Tags42".
    ''' </summary>
    Default Public Overloads ReadOnly Property ModuleUserSetting(ByVal key As String) As String
        Get
            If GalleryMode = RunMode.PersonalGallery Then
                Return MyBase.ModuleUserSetting(key & UserId.ToString)
            Else
                Return MyBase.ModuleUserSetting(key)
            End If
        End Get
    End Property

    Public ReadOnly Property TagList() As ArrayList
        Get
            ' Tags are stored as one comma-separated setting. Only the whole string is trimmed, so
            ' "a, b" yields "a" and " b". BindMedias trims each item itself.
            Dim tagString As String = Me("TGG_Tags")
            tagString = tagString.Trim
            If tagString = "" Then
                ' Every call builds a new ArrayList, so callers such as BindTags may add to the
                ' result without changing the stored setting.
                Return New ArrayList()
            Else
                Dim tags As ArrayList = New ArrayList(tagString.Split(","c))
                Return tags
            End If
        End Get
    End Property

    Public ReadOnly Property Tags() As String
        Get
            Dim tagItems As ArrayList = TagList
            Dim strReturn As StringBuilder = New StringBuilder
            ' Builds an unordered list with an "All" entry first, followed by each configured tag
            ' in stored order, inserted as-is.
            strReturn.Append("<ul>")
            strReturn.Append("<li>All</li>")
            For i As Integer = 0 To tagItems.Count - 1
                strReturn.Append("<li>" & CType(tagItems(i), String) & "</li>")
            Next
            strReturn.Append("</ul>")
            Return strReturn.ToString()
        End Get
    End Property

    Protected ReadOnly Property Theme() As String
        Get
            Dim t As String = Me("Highslide_Theme")
            If t = "" Then
                ' Highslide theme falls back to "rounded-white" when the setting is empty.
                t = "rounded-white"
            End If
            Return t
        End Get
    End Property

    Protected ReadOnly Property WrapperClass() As String
        Get
            Return Me("Highslide_WrapperClass")
        End Get
    End Property

    Public ReadOnly Property NumberOfImages() As Integer
        Get
            Dim num As Integer = Utility.SafeParse(Me("TGG_NumberOfImages"))
            ' A missing or non-positive value falls back to 4 images per tag row.
            ' lstMedias_ItemDataBound also divides 100 by this value for the column width, so the
            ' fallback keeps that division away from zero.
            If num <= 0 Then num = 4
            Return num
        End Get
    End Property

    Public ReadOnly Property NumberOfImages2() As Integer
        Get
            Dim num As Integer = Utility.SafeParse(Me("TGG_NumberOfImages2"))
            ' Page size of the large list in BindData, with the same fallback of 4.
            If num <= 0 Then num = 4
            Return num
        End Get
    End Property

    ''' <summary>
    ''' Caches the lower-cased text of UseHtml5 for the request, so it can be dropped straight into
    ''' generated JavaScript as a literal such as true or false.
    ''' </summary>
    Private _useHtml5OrNot As String = ""

    Public ReadOnly Property UseHtml5OrNot() As String
        Get
            If _useHtml5OrNot = "" Then
                _useHtml5OrNot = Me.UseHtml5.ToString.ToLower()
            End If
            Return _useHtml5OrNot
        End Get
    End Property

    Public ReadOnly Property DateFormat() As String
        Get
            ' Read from the gallery-wide defaults through Utility.GetUMGDefault, not from this
            ' module's settings, so the default property's per-user suffix does not apply here.
            Dim format As String = Utility.GetUMGDefault("TGG_DateFormat")
            If format = "" Then
                format = "MMMM dd, hh:mm tt"
            End If
            Return format
        End Get
    End Property

    Public Property CurrentTag() As String
        Get
            ' Kept in ViewState so that pager postbacks, which call BindData(False), still know
            ' which tag or keyword is selected. An empty value means all media. A "K:" prefix
            ' marks a keyword search.
            Return CStr(ViewState("CurrentTag"))
        End Get
        Set(ByVal Value As String)
            ViewState("CurrentTag") = Value
            ' Rebinds lstTags so the links are fresh before the one matching the new value is
            ' marked.
            BindTags()
            For i As Integer = 0 To lstTags.Items.Count - 1
                Dim b As LinkButton = CType(lstTags.Items(i).FindControl("lnkTag"), LinkButton)
                ' An empty value matches a link whose text is the literal "All", whereas BindTags
                ' adds the text Localize("All"). A "K:keyword" value matches no tag link, so
                ' nothing is marked during a search.
                If (Value = b.Text) Or (Value = "" And b.Text = "All") Then
                    b.CssClass = "active"
                    ' The active link gets client-side "return false;", so clicking the already
                    ' selected tag does not post back.
                    b.Attributes("OnClick") = "return false;"
                End If
            Next
        End Set
    End Property

    Public ReadOnly Property MediaWidth() As Integer
        Get
            Dim width As Integer = Utility.SafeParse(Me("TGG_MediaWidth"))
            ' Size used for video and audio players in GetMediaOutput and for picture width in
            ' GetPhotoDisplay2. The defaults are 600 by 400 pixels.
            If width <= 0 Then Return 600
            Return width
        End Get
    End Property

    Public ReadOnly Property MediaHeight() As Integer
        Get
            Dim height As Integer = Utility.SafeParse(Me("TGG_MediaHeight"))
            If height <= 0 Then Return 400
            Return height
        End Get
    End Property

    Private _displayOriginal As String = ""

    Public ReadOnly Property DisplayOriginalImageInLargeList() As Boolean
        Get
            ' The setting is read once and cached as text. An empty setting counts as "True". Any
            ' value other than the exact string "True", including "true", turns the original-image
            ' display off.
            If _displayOriginal = "" Then
                _displayOriginal = Me("TGG_DisplayOriginal")
                If _displayOriginal = "" Then _displayOriginal = "True"
            End If

            If _displayOriginal = "True" Then Return True Else Return False
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RegisterScriptLibrary("jquery.min.js")
        RegisterScriptLibrary("TagGroupedGrid.js")
        ' The grid stylesheet goes in as a raw link tag inside a client script block, while the
        ' Highslide and media library stylesheets go through RegisterCssStyle.
        DotNetNuke.UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "TagGroupedGrid", "<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl("css/TagGroupedGrid/TagGroupedGrid.css") & """ />")

        RegisterCssStyle(ResolveUrl("css/highslide/highslide.css"))
        RegisterCssStyle(ResolveUrl("Css/MediaLibrary/MediaLibrary.css"))

        RegisterScriptLibrary("highslide-full.js")
        RegisterScriptLibrary("highslide-bridge.js")
        ' Exposes the module path to the client scripts as a global variable.
        RegisterScriptBlock("modulePath", "var modulePath='" & ModulePath & "';")

        ' The grid is bound only on the first request. On postbacks the click, search and pager
        ' handlers decide which list to rebind.
        If Not Page.IsPostBack Then
            BindTags()
            BindMedias()
        End If

        ' The dnn, dnn_xml and dnn_xmlhttp client namespaces are registered only when the browser
        ' supports DHTML. These are what a client-side callback into RaiseClientAPICallbackEvent
        ' uses.
        If DotNetNuke.UI.Utilities.ClientAPI.BrowserSupportsFunctionality(DotNetNuke.UI.Utilities.ClientAPI.ClientFunctionality.DHTML) Then
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn_xml)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
        End If

        If Page.IsPostBack = False Then
            ' The localized prompt doubles as placeholder text: clicking the box clears it while
            ' it still holds the prompt.
            txtSearch.Text = Localize("SearchByKeyword")
            txtSearch.Attributes.Add("onclick", "if (this.value=='" & Localize("SearchByKeyword") & "')this.value='';")
            ' Client-side guard on the search button: it cancels the postback when the keyword is
            ' shorter than 2 characters or is still the prompt text.
            imgSearch.Attributes.Add("onclick", "var keyword=document.getElementById('" & txtSearch.ClientID & "').value;if (keyword.length<2 || keyword=='" & Localize("SearchByKeyword") & "')return false;")
        End If
    End Sub

    Private Sub BindTags()
        Dim tags As ArrayList = Me.TagList
        ' The localized "All" entry is appended after the configured tags, so it appears last in
        ' lstTags.
        tags.Add(Localize("All"))
        lstTags.DataSource = tags
        lstTags.DataBind()
    End Sub

    Private Sub BindMedias()
        ' Keys are trimmed tag names and values are their media lists. lstMedias binds to the
        ' dictionary, so each row's DataItem is a KeyValuePair(Of String, ArrayList).
        Dim hash As New Generic.Dictionary(Of String, ArrayList)
        Dim allMedia As ArrayList = PhotoController.ListTopX(Me.ModuleId, Me.NumberOfImages)

        Dim tagItems As ArrayList = Me.TagList
        For i As Integer = 0 To tagItems.Count - 1
            Dim tag As String = CStr(tagItems.Item(i)).Trim
            ' A tag configured twice (after trimming) is queried and shown only once.
            If hash.ContainsKey(tag) = False Then
                Dim list As ArrayList = PhotoController.ListByTag(tag)
                hash.Add(tag, list)
            End If
        Next

        ' Added after the tags with Dictionary.Add. If a configured tag equals the localized "All"
        ' text, this Add throws ArgumentException for the duplicate key.
        hash.Add(Localize("All"), allMedia)

        lstMedias.DataSource = hash
        lstMedias.DataBind()
    End Sub

    ''' <summary>
    ''' Builds the HTML for one thumbnail cell in a tag row. FormatedFilePaths fills the big-picture
    ''' URL, thumbnail URL and manage URL through its ByRef arguments.
    ''' </summary>
    Protected Function GetPhotoDisplay(ByVal objPhotoInfo As PhotoInfo) As String
        If objPhotoInfo Is Nothing Then Return "&nbsp;"
        Dim strReturn As StringBuilder = New StringBuilder
        Dim strDateFormat As String

        Dim strBigPicture As String = ""
        Dim strSmallPicture As String = ""
        Dim strLinkManageUrl As String = ""
        FormatedFilePaths(objPhotoInfo, strBigPicture, strSmallPicture, strLinkManageUrl)

        Dim strTitle As String = objPhotoInfo.Title
        ' The title is prepared for a JavaScript string inside a single-quoted onclick attribute.
        ' Apostrophes are removed, backslashes doubled, double quotes escaped, and the result
        ' attribute-encoded. For example, Bob's "cat" becomes Bobs \&quot;cat\&quot;, which the
        ' browser decodes back to Bobs \"cat\" inside the script.
        If strTitle.IndexOf("'") >= 0 Then strTitle = strTitle.Replace("'", "")
        If strTitle.IndexOf("\") >= 0 Then strTitle = strTitle.Replace("\", "\\")
        If strTitle.IndexOf("""") >= 0 Then strTitle = strTitle.Replace("""", "\""")
        strTitle = HttpUtility.HtmlAttributeEncode(strTitle)
        strReturn.Append("<table><tr><td>")

        If objPhotoInfo.MediaType = MediaType.Picture Then
            ' Pictures open in Highslide with this row's tag as slideshowGroup, so next and
            ' previous in the popup stay within the row being bound.
            strReturn.Append("<a class='highslide' href='" & strBigPicture & "' onclick='return hs.expand(this, {slideshowGroup: """ & TagBeingBound & """, captionText:""" & strTitle & """})'><img border='0' src='" & strSmallPicture & "' title='" & strTitle & "' />")
        Else
            If objPhotoInfo.Src <> "" Then
                ' Other media with a source file opens through hsExpandMedia. It receives the
                ' media type name, the media URL, the item's own width and height, and the HTML5
                ' flag as a bare JavaScript literal.
                strReturn.Append("<a class='highslide' href='javascript:void(0);' onclick='return hsExpandMedia(this, """ & strTitle & """,""" & CType(objPhotoInfo.MediaType, MediaType).ToString & """,""" & strBigPicture & """, " & objPhotoInfo.MediaWidth.ToString & ", " & objPhotoInfo.MediaHeight.ToString & "," & Me.UseHtml5OrNot & ")'><img border='0' src='" & strSmallPicture & "' title='" & strTitle & "' />")
            Else
                ' Media with no source file is HTML content. After Utility.HandleHtmlTokens
                ' processes it, it is passed to hsExpand.
                strReturn.Append("<a class='highslide' href='javascript:void(0);' onclick='return hsExpand(this, """ & strTitle & """,""" & Utility.HandleHtmlTokens(objPhotoInfo.HtmlContent) & """)'><img border='0' src='" & strSmallPicture & "' title='" & strTitle & "' />")
            End If
        End If

        strReturn.Append("</a>")

        ' The visible title is HTML-encoded from the original Title, not from the escaped strTitle
        ' built for the script.
        strReturn.Append("<div class='title'>" & HttpUtility.HtmlEncode(objPhotoInfo.Title) & "</div>")
        strReturn.Append("<div class='author'>" & Utility.GetUserName(objPhotoInfo.CreatedByUser, PortalId) & "</div>")

        ' Same setting and fallback as the DateFormat property, read here directly.
        strDateFormat = Utility.GetUMGDefault("TGG_DateFormat")
        If strDateFormat = "" Then strDateFormat = "MMMM dd, hh:mm tt"
        strReturn.Append("<div class='createdtime'>" & objPhotoInfo.CreatedDate.ToString(strDateFormat) & "</div>")
        strReturn.Append("</div>")

        strReturn.Append("</td></tr></table>")

        Return strReturn.ToString
    End Function

    ''' <summary>
    ''' Builds one item of the paged large list: the full-size media followed by an author avatar,
    ''' title, description, date and tag string. Unlike GetPhotoDisplay, it has no check for a
    ''' Nothing item.
    ''' </summary>
    Protected Function GetPhotoDisplay2(ByVal objPhotoInfo As PhotoInfo) As String
        Dim strReturn As StringBuilder = New StringBuilder

        Dim strBigPicture As String = ""
        Dim strSmallPicture As String = ""
        Dim strLinkManageUrl As String = ""
        FormatedFilePaths(objPhotoInfo, strBigPicture, strSmallPicture, strLinkManageUrl)

        Dim strTitle As String = objPhotoInfo.Title
        If strTitle.IndexOf("'") >= 0 Then strTitle = strTitle.Replace("'", "")
        If strTitle.IndexOf("\") >= 0 Then strTitle = strTitle.Replace("\", "\\")
        If strTitle.IndexOf("""") >= 0 Then strTitle = strTitle.Replace("""", "\""")
        strTitle = HttpUtility.HtmlAttributeEncode(strTitle)
        strReturn.Append("<div class='largeItem'>")
        strReturn.Append("<div class='largeItemInner'>")

        If objPhotoInfo.MediaType = MediaType.Picture Then
            ' With DisplayOriginalImageInLargeList on, the big picture is shown at its own size
            ' with no Highslide link. Otherwise it is shown at MediaWidth and links to a Highslide
            ' popup.
            If Me.DisplayOriginalImageInLargeList Then
                strReturn.Append("<img border='0' src='" & strBigPicture & "' title='" & strTitle & "' />")
            Else
                strReturn.Append("<a class='highslide' href='" & strBigPicture & "' onclick='return hs.expand(this, {slideshowGroup: """ & TagBeingBound & """, captionText:""" & strTitle & """})'><img border='0' src='" & strBigPicture & "' title='" & strTitle & "' width='" & MediaWidth.ToString & "' />")
            End If
        Else
            ' Video, audio, PDF and HTML items get an inline player or their HTML from
            ' GetMediaOutput. The thumbnail is passed for the Flash video screenshot.
            strReturn.Append(GetMediaOutput(objPhotoInfo, strSmallPicture, strBigPicture))
        End If

        strReturn.Append("</a>")

        Dim provider As ProfileProvider = PreferedProfileProvider
        Dim avatarUrl As String = ""
        If provider IsNot Nothing Then
            ' An avatar is only looked up when a preferred profile provider exists and the item
            ' has a positive creator id. Otherwise, or if the provider returns empty, the module's
            ' bundled Avatar.jpg is used.
            If objPhotoInfo.CreatedByUser > 0 Then avatarUrl = provider.GetAvatar(PortalId, objPhotoInfo.CreatedByUser)
        End If
        If avatarUrl = "" Then avatarUrl = ResolveUrl(ModulePath & "Images/Avatar.jpg")

        strReturn.Append("<table cellpadding='0' cellspacing='0' style='padding-top:10px;'><tr><td><img src='" & avatarUrl & "' height='40' title='" & Utility.GetUserName(objPhotoInfo.CreatedByUser, PortalId) & "' /></td><td style='vertical-align:top;padding-left:10px;'><div class='largeItemTitle'>" & HttpUtility.HtmlEncode(objPhotoInfo.Title) & "</div>" & _
            "<div class='largeItemDescription'>" & HttpUtility.HtmlEncode(objPhotoInfo.Description) & "</div><div class='createdtime'>" & objPhotoInfo.CreatedDate.ToString(Me.DateFormat) & " | " & HttpUtility.HtmlEncode(objPhotoInfo.TagString) & "</div></td></tr></table>")

        strReturn.Append("</div>")
        strReturn.Append("</div>")
        strReturn.Append("</div>")

        Return strReturn.ToString
    End Function

    Private Sub ShowLargeList(ByVal strTag As String)
        Dim tagForSearch As String = strTag
        ' The localized "All" link maps to an empty selection, which BindData treats as all
        ' approved media.
        If strTag = Localize("All") Then tagForSearch = ""

        ' Setting CurrentTag also rebinds lstTags and highlights the chosen link.
        CurrentTag = tagForSearch

        lstMedias.Visible = False
        pnlLargeList.Visible = True

        If tagForSearch = "" Then
            lblSelection.Text = Localize("AllMedias")
        Else
            lblSelection.Text = Localize("MediasWithTag").Replace("[TAG]", HttpUtility.HtmlEncode(strTag))
        End If

        ' True resets the pager's page count and refreshes the no-results label for the new
        ' selection.
        BindData(True)
    End Sub

    ''' <summary>
    ''' Fills lstLargeList with one page of the selection held in CurrentTag. resetPages is True
    ''' when the selection changed and False for a page change.
    ''' </summary>
    Private Sub BindData(ByVal resetPages As Boolean)
        Dim currentTagSelection As String = CurrentTag
        Dim list As ArrayList
        If currentTagSelection = "" Then
            ' Empty selection: all approved media of this module.
            list = PhotoController.ListAll(Me.ModuleId, 0, PhotoStatus.Approved)
        Else
            If currentTagSelection.StartsWith("K:") = True Then
                ' Keyword search: the text after the "K:" prefix is searched within this portal
                ' and module, so "K:beach" searches "beach". A tag that itself starts with "K:" is
                ' also treated as a search.
                list = PhotoController.Search(PortalId, currentTagSelection.Substring(2), False, Me.ModuleId)
            Else
                list = PhotoController.ListByTag(currentTagSelection)
            End If
        End If

        Dim objPaged As PagedDataSource = New PagedDataSource
        objPaged.DataSource = list
        objPaged.AllowPaging = True
        objPaged.PageSize = Me.NumberOfImages2

        ' The pager's page is applied only while it is below PageCount. Otherwise the
        ' PagedDataSource stays on its first page. With 10 items and a page size of 4, PageCount
        ' is 3, so a page value of 3 or more shows the first page.
        If ucNumericPagination.CurrentPage < objPaged.PageCount Then objPaged.CurrentPageIndex = ucNumericPagination.CurrentPage

        If resetPages = True Then ucNumericPagination.Pages = objPaged.PageCount
        lstLargeList.DataSource = objPaged
        lstLargeList.DataBind()
        If resetPages = True Then
            ' objPaged.Count counts only the items on the current page, so the label shows exactly
            ' when the bound page is empty. On page changes the label is left as it was.
            If objPaged.Count > 0 Then
                lblNoResults.Visible = False
            Else
                lblNoResults.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns inline HTML for a non-picture item. Video and audio use the HTML5 video or audio tag
    ''' when UseHtml5 is set, and the module's Flash players otherwise, sized by MediaWidth and
    ''' MediaHeight.
    ''' </summary>
    Private Function GetMediaOutput(ByVal objPhotoInfo As PhotoInfo, ByVal strThumbnail As String, ByVal strMediaUrl As String) As String
        If objPhotoInfo.Src <> "" Then
            If objPhotoInfo.MediaType = MediaType.Video Then
                If Me.UseHtml5 Then
                    Return "<video src='" & strMediaUrl & "' type='video/mp4' width='" & MediaWidth.ToString & "px' height='" & MediaHeight.ToString & "px' controls='controls'></video>"
                Else
                    Return "<object allowFullScreen='True' allowScriptAccess='always' allowNetworking='all' width='" & MediaWidth.ToString & "' height='" & MediaHeight.ToString & "'><param name='movie' value='" & ModulePath & "SimpleVideo.swf' /><param name='allowFullScreen' value='true' /><param name='flashvars' value='video=" & strMediaUrl & "&autoStart=False&showControlBar=True&screenshot=" & strThumbnail & "' /><embed src='" & ModulePath & "SimpleVideo.swf' type='application/x-shockwave-flash' allowFullScreen='True' allowScriptAccess='always' allowNetworking='all' width='" & MediaWidth.ToString & "' height='" & MediaHeight.ToString & "' flashvars='video=" & strMediaUrl & "&autoStart=False&showControlBar=True&screenshot=" & strThumbnail & "'></embed></object>"
                End If
            ElseIf objPhotoInfo.MediaType = MediaType.Audio Then
                If Me.UseHtml5 Then
                    Return "<audio src='" & strMediaUrl & "' type='audio/mp3' width='" & MediaWidth.ToString & "px' height='" & MediaHeight.ToString & "px' controls='controls'></audio>"
                Else
                    Return "<object allowFullScreen='True' allowScriptAccess='always' allowNetworking='all' width='" & MediaWidth.ToString & "' height='" & MediaHeight.ToString & "'><param name='movie' value='" & ModulePath & "SimpleAudio.swf' /><param name='allowFullScreen' value='true' /><param name='flashvars' value='audioUrl=" & strMediaUrl & "&autoStart=False' /><embed src='" & ModulePath & "SimpleAudio.swf' type='application/x-shockwave-flash' allowFullScreen='True' allowScriptAccess='always' allowNetworking='all' width='" & MediaWidth.ToString & "' height='" & MediaHeight.ToString & "' flashvars='audioUrl=" & strMediaUrl & "&autoStart=False'></embed></object>"
                End If
            ElseIf objPhotoInfo.MediaType = MediaType.Pdf Then
                ' PDF items are embedded using the item's own MediaWidth and MediaHeight rather
                ' than the module setting.
                Return "<object allowFullScreen='True' allowScriptAccess='always' allowNetworking='all' width='" & objPhotoInfo.MediaWidth.ToString & "' height='" & objPhotoInfo.MediaHeight.ToString & "'><param name='movie' value='" & strMediaUrl & "' /><param name='allowFullScreen' value='true' /><embed src='" & strMediaUrl & "' type='application/x-shockwave-flash' allowFullScreen='True' allowScriptAccess='always' allowNetworking='all' width='" & objPhotoInfo.MediaWidth.ToString & "' height='" & objPhotoInfo.MediaHeight.ToString & "'></embed></object>"
            Else
            End If
        Else
            ' An item with no source file is rendered as its stored HTML content, without token
            ' handling.
            Return objPhotoInfo.HtmlContent
        End If
    End Function

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Controls declared in the .ascx markup. lstMedias is the tag-grouped grid, while pnlLargeList
    ''' holds lstLargeList, its pager and the labels used by ShowLargeList and the search.
    ''' </summary>
    Protected WithEvents lstTags As System.Web.UI.WebControls.DataList
    Protected WithEvents lstMedias As System.Web.UI.WebControls.DataList

    Protected WithEvents txtSearch As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlLargeList As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSelection As System.Web.UI.WebControls.Label
    Protected WithEvents lstLargeList As System.Web.UI.WebControls.DataList
    Protected WithEvents ucNumericPagination As RenteRen.UltraPhotoGallery.NumericPagination
    Protected WithEvents lblNoResults As System.Web.UI.WebControls.Label
    Protected WithEvents imgSearch As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Wired from the lstTags item template. The clicked link's text is the tag, including the
    ''' localized "All".
    ''' </summary>
    Protected Sub lnkTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lnk As LinkButton = DirectCast(sender, LinkButton)
        ShowLargeList(lnk.Text)
    End Sub

    Protected Sub lnkSeeMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lnk As LinkButton = DirectCast(sender, LinkButton)
        ' Reads the tag from ToolTip rather than Text, so the see-more link in each grid row must
        ' carry its tag name in ToolTip.
        ShowLargeList(lnk.ToolTip)
    End Sub

    Protected Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rebinds the tag list so no link stays marked active, then brings the grid back and
        ' rebinds it, because Page_Load binds it only on the first request.
        BindTags()
        lstMedias.Visible = True
        pnlLargeList.Visible = False
        BindMedias()
    End Sub

    Protected Sub lstMedias_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs)
        Dim tblPhotos As DataList = CType(e.Item.FindControl("lstPhotos"), DataList)
        Dim maxNumberOfImages As Integer = Me.NumberOfImages

        ' Set before the inner list binds, so GetPhotoDisplay, when called during that bind,
        ' groups pictures by this row's tag.
        Me.TagBeingBound = CType(e.Item.DataItem, KeyValuePair(Of String, ArrayList)).Key

        Dim photos As ArrayList = CType(e.Item.DataItem, KeyValuePair(Of String, ArrayList)).Value
        ' Trims the controller's list in place to the configured count: with 4 allowed and 7
        ' found, items 4 to 6 are removed.
        If photos.Count > maxNumberOfImages Then photos.RemoveRange(maxNumberOfImages, photos.Count - maxNumberOfImages)

        ' Spreads the cells evenly: 4 images per row gives each item 25% width.
        tblPhotos.ItemStyle.Width = New Unit(100 / maxNumberOfImages, UnitType.Percentage)
        tblPhotos.DataSource = photos
        tblPhotos.DataBind()
    End Sub

    Private Sub imgSearch_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgSearch.Click
        lstMedias.Visible = False
        pnlLargeList.Visible = True
        lblSelection.Text = Localize("MediasWithKeyword").Replace("[KEYWORD]", HttpUtility.HtmlEncode(txtSearch.Text))

        ' The keyword is stored with a "K:" prefix so that later pager postbacks, which rebuild
        ' from CurrentTag, repeat the search.
        CurrentTag = "K:" & txtSearch.Text

        BindData(True)
    End Sub

    Private Sub ucNumericPagination_PageChanged(ByVal page As Integer) Handles ucNumericPagination.PageChanged
        ' A page change keeps the pager's page count and the no-results label and only rebinds the
        ' visible page.
        BindData(False)
    End Sub

    ''' <summary>
    ''' Client callback whose argument has the form "type|value", such as "T|beach". An argument
    ''' with no "|" makes param(1) throw. A type other than A, T or ALL yields an empty string.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        Dim param() As String = eventArgument.Split(New Char() {"|"c})
        Dim ttype As String = param(0)
        Dim value As String = param(1)
        Dim hash As New Hashtable
        If ttype = "A" Then 'Top X by Tag
            Dim tagId As Integer = Utility.SafeParse(value)
            ' "A" treats the value as a numeric id, parsed with SafeParse, and returns its list
            ' keyed by the parsed id.
            Dim list As ArrayList = PhotoController.List(tagId, True)
            hash.Add(tagId.ToString, list)
        ElseIf ttype = "T" Then 'Tag top X
            Dim list As ArrayList = PhotoController.ListByTag(value)
            hash.Add(value, list)
        ElseIf ttype = "ALL" Then
            Dim allMedia As ArrayList = PhotoController.ListTopX(Me.ModuleId, Me.NumberOfImages)
            ' "ALL" mirrors BindMedias but keys the top list with the literal "All" and adds tags
            ' untrimmed. Hashtable.Add throws if a tag repeats or equals "All".
            hash.Add("All", allMedia)

            Dim tagItems As ArrayList = Me.TagList
            For i As Integer = 0 To tagItems.Count - 1
                Dim tag As String = CStr(tagItems.Item(i))
                Dim list As ArrayList = PhotoController.ListByTag(tag)
                hash.Add(tag, list)
            Next
        End If
        Dim strDateFormat As String = Utility.GetUMGDefault("TGG_DateFormat")
        If strDateFormat = "" Then strDateFormat = "MMMM dd, hh:mm tt"
        Dim sb As StringBuilder = New StringBuilder
        ' Each group is written as "{tag", then one "[id,title,author,date,bigUrl,thumbUrl,]" per
        ' item, then "}". Every field ends with a comma. Hashtable order decides the order of the
        ' groups.
        For Each entry As DictionaryEntry In hash
            Dim tag As String = CStr(entry.Key)
            Dim photos As ArrayList = CType(entry.Value, ArrayList)
            sb.Append("{" & tag)
            For i As Integer = 0 To photos.Count - 1
                Dim photo As PhotoInfo = CType(photos(i), PhotoInfo)
                sb.Append("[")
                sb.Append(photo.ItemId.ToString & ",")
                sb.Append(photo.Title.ToString & ",")
                sb.Append(Utility.GetUserName(photo.CreatedByUser, Me.PortalId) & ",")
                sb.Append(photo.CreatedDate.ToString(strDateFormat) & ",")

                Dim strThumbnail As String = ""
                Dim strLinkManageUrl As String = ""
                Dim strBigPicture As String = ""
                FormatedFilePaths(photo, strBigPicture, strThumbnail, strLinkManageUrl)

                sb.Append(strBigPicture & ",")
                sb.Append(strThumbnail & ",")
                sb.Append("]")
            Next
            sb.Append("}")
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Turns an infix expression into a "|"-separated postfix string and evaluates it with
    ''' CalculateParenthesesExpressionEx. Spaces are removed first, and any character that is not a
    ''' digit, a parenthesis or + - * / is skipped.
    ''' </summary>
    Private Function CalculateParenthesesexpression_r(ByVal Expression As String) As String
        Dim Operators As New ArrayList
        Dim RPNExpression, Operator1, temp As String

        RPNExpression = ""
        Expression = Expression.Replace(" ", "")

        Do While Expression.Length > 0
            Operator1 = ""
            If Char.IsNumber(Expression(0)) Then
                ' Consecutive digits form one number. For example, "12+3" takes "12", then emits
                ' "12|".
                While [Char].IsNumber(Expression(0))
                    Operator1 = Operator1 & Expression(0).ToString
                    Expression = Expression.Substring(1)
                    If Expression = "" Then
                        Exit While
                    End If
                End While
                RPNExpression += Operator1 & "|"
            ElseIf Expression.Length > 0 AndAlso Expression(0).ToString = "(" Then
                Operators.Add("(")
                Expression = Expression.Substring(1)
            ElseIf Expression.Length > 0 AndAlso Expression(0).ToString = ")" Then
                Operator1 = ""
                While True
                    ' On ")" operators are popped onto the output until the matching "(", which is
                    ' discarded.
                    If Operators(Operators.Count - 1).ToString <> "(" Then
                        Operator1 += Operators(Operators.Count - 1).ToString & "|"
                        Operators.RemoveAt(Operators.Count - 1)
                    Else
                        Operators.RemoveAt(Operators.Count - 1)
                        Exit While
                    End If
                End While
                RPNExpression += Operator1
                Expression = Expression.Substring(1)
            ElseIf Expression.Length > 0 AndAlso (Expression(0).ToString = "*" _
            OrElse Expression(0).ToString = "/" _
            OrElse Expression(0).ToString = "+" _
            OrElse Expression(0).ToString = "-") Then
                Operator1 = ""
                temp = Expression(0).ToString
                If Operators.Count > 0 Then
                    ' The incoming operator is pushed on top of "(" or when it binds tighter than
                    ' the top (* or / over + or -). Otherwise exactly one operator is popped
                    ' first, which makes "1-2-3" come out as "1|2|-|3|-", giving (1-2)-3 = -4.
                    If (Operators(Operators.Count - 1).ToString = "(") OrElse (verifyOperatorPriority(temp, Operators(Operators.Count - 1).ToString)) Then
                        Operators.Add(temp)
                    Else
                        Operator1 += Operators(Operators.Count - 1).ToString & "|"
                        Operators.RemoveAt(Operators.Count - 1)
                        Operators.Add(temp)

                        RPNExpression += Operator1
                    End If
                Else
                    Operators.Add(temp)
                End If
                Expression = Expression.Substring(1)
            Else
                Expression = Expression.Substring(1)
            End If
        Loop
        Operator1 = ""
        ' Remaining operators are emitted from the top of the stack down. For example, "2*(3+4)"
        ' ends with "*" left over and gives "2|3|4|+|*".
        While (Operators.Count <> 0)
            Operator1 += Operators(Operators.Count - 1).ToString & "|"
            Operators.RemoveAt(Operators.Count - 1)
        End While
        ' Drops the last "|" of the popped operators so that the later split yields no empty
        ' token. This requires at least one operator to be left on the stack here.
        RPNExpression += Operator1.Substring(0, Operator1.Length - 1)
        Return CalculateParenthesesExpressionEx(RPNExpression)
    End Function

    ''' <summary>
    ''' Evaluates a "|"-separated postfix string using a stack of number strings and returns the
    ''' final value as text. For example, "2|3|4|+|*" gives 3+4=7, then 2*7=14, returned as "14".
    ''' </summary>
    Private Function CalculateParenthesesExpressionEx(ByVal Expression As String) As String
        '-------------------------------------------------------------------------------------------
        ' This function calculates the value of a parentheses expression.
        '-------------------------------------------------------------------------------------------
        Dim operand1, operand2 As Single
        Dim Operators As New ArrayList
        Dim variables() As String
        Expression = Expression.Replace(" ", "")
        variables = Expression.Split(System.Convert.ToChar("|"))

        Dim index As Int32
        For index = 0 To variables.Length - 1
            ' Only the first character of a token is tested, so a token starting with a digit is
            ' pushed as a number and anything else is treated as an operator.
            If [Char].IsNumber(variables(index), 0) = True Then
                Operators.Add(variables(index).ToString)
            Else
                ' The top of the stack is the right operand, so "8|2|/" computes 8/2 = 4. Values
                ' are converted to Double and narrowed into Single operands.
                operand2 = System.Convert.ToDouble(Operators.Item(Operators.Count - 1))
                Operators.RemoveAt(Operators.Count - 1)
                operand1 = System.Convert.ToDouble(Operators.Item(Operators.Count - 1))
                Operators.RemoveAt(Operators.Count - 1)
                Operators.Add(calculate(operand1, operand2, variables(index)).ToString)
            End If
        Next
        CalculateParenthesesExpressionEx = Operators.Item(0).ToString
    End Function

    ''' <summary>
    ''' True only when the first operator is * or / and the second is + or -. Equal priority returns
    ''' False, which makes the caller pop before pushing.
    ''' </summary>
    Private Function verifyOperatorPriority(ByVal Operator1 As String, ByVal Operator2 As String) As Boolean
        If (Operator1 = "*" AndAlso Operator2 = "+") Then Return True
        If (Operator1 = "*" AndAlso Operator2 = "-") Then Return True
        If (Operator1 = "/" AndAlso Operator2 = "+") Then Return True
        If (Operator1 = "/" AndAlso Operator2 = "-") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Applies one operator in Single arithmetic. An unknown operator returns operand1 unchanged.
    ''' Division by zero gives infinity or NaN rather than an exception.
    ''' </summary>
    Private Function calculate(ByVal operand1 As Single, ByVal operand2 As Single, ByVal operator2 As String) As Single
        '-------------------------------------------------------------------------------------------
        ' This function actually makes the arithmetic calculus.
        '-------------------------------------------------------------------------------------------
        Select Case operator2
            Case "*"
                operand1 *= operand2
            Case "/"
                operand1 /= operand2
            Case "+"
                operand1 += operand2
            Case "-"
                operand1 -= operand2
            Case Else
        End Select
        Return operand1
    End Function

End Class
