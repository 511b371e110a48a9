Option Explicit On
Imports System.IO
Imports System.Xml
Imports System.Web
Imports System.Web.UI
Imports DotNetNuke

Public MustInherit Class MediaLibrary
    Inherits DisplayCtlBase

    ''' <summary>
    ''' Per-album counters for GenerateDataXml, keyed by album ItemId and created lazily by
    ''' AlbumItemsLeft. The table lives on the control instance, so all four media-type passes in
    ''' one GetDataXml call share it.
    ''' </summary>
    Private htAlbumItemsLeft As Hashtable
    ''' <summary>
    ''' Sorts PhotoInfo items newest first by TakenDate: it compares B against A, so it reverses the
    ''' usual ascending order. Grouping in txtMediaPath_TextChanged depends on items with the same
    ''' display date ending up next to each other.
    ''' </summary>
    Public Class DateComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim PhotoA As PhotoInfo = CType(x, PhotoInfo)
            Dim PhotoB As PhotoInfo = CType(y, PhotoInfo)

            Return (PhotoB.TakenDate.CompareTo(PhotoA.TakenDate))
        End Function
    End Class
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' The fields below are lazy caches. An empty string means "not read yet", so each setting is
    ''' read at most once per request unless the setting itself is empty.
    ''' </summary>
    Private _compareDateField As String = ""
    Private _compareDateBy As String = ""
    Private _xmlPath As String = ""
    Private _userRoleNameArray As String()
    Private _useHtml5OrNot As String = ""
    Private _groupByTakenDate As String = ""

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Registers the Highslide and media library styles and scripts on every request, and exposes
    ''' modulePath to client script. On the first load the path comes from the default-choice
    ''' setting. The handler is then called directly, because TextChanged does not fire when a page
    ''' first loads.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RegisterCssStyle(ResolveUrl("css/highslide/highslide.css"))
        RegisterCssStyle(ResolveUrl("Css/MediaLibrary/MediaLibrary.css"))
        RegisterScriptLibrary("jquery.min.js")
        RegisterScriptLibrary("MediaLibrary.js")
        RegisterScriptLibrary("highslide-full.js")
        RegisterScriptLibrary("highslide-bridge.js")

        RegisterScriptBlock("modulePath", "var modulePath='" + Me.ModulePath + "';")
        If Not Page.IsPostBack Then
            txtMediaPath.Text = Me("MediaLibrary_DefaultChoices")
            txtMediaPath_TextChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub txtMediaPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMediaPath.TextChanged
        Dim xmlFile As String = Me.Server.MapPath(Me.XmlPath)
        Dim currentXml = RenteRen.UltraPhotoGallery.Utility.ReadXML(xmlFile)
        Dim nodes = currentXml.SelectSingleNode("//gallery" + txtMediaPath.Text)

        If nodes Is Nothing And txtMediaPath.Text <> "" Then
            txtMediaPath.Text = ""
            nodes = currentXml.SelectSingleNode("//gallery")
        End If

        ' Collects every leaf photo element under the selected node, then sorts the list newest
        ' first.
        Dim lstPhotos As New ArrayList
        Me.GetPhotosFromPath(nodes.ChildNodes, lstPhotos)

        lstPhotos.Sort(New DateComparer)
        Dim groups As New ArrayList
        Dim html As New System.Text.StringBuilder
        ' Items are grouped into sections while the list is walked. A new section starts each time
        ' the display date differs from the previous item's date. Each header carries a "[0]"
        ' placeholder that is filled in when its section closes.
        Dim lastDate As String = ""
        Dim counting As Integer = 1
        For index As Integer = 0 To lstPhotos.Count - 1
            Dim objPhotoInfo As PhotoInfo = CType(lstPhotos(index), PhotoInfo)

            Dim displayDate As String = GetDisplayDate(objPhotoInfo)
            If displayDate = lastDate Then
                counting += 1
            Else
                ' Closes the previous section before opening a new one. Replace touches the whole
                ' builder, but earlier placeholders are already filled, so only the open section's
                ' "[0]" gets the count. Example: dates A, A, B gives "(2 items)" when B arrives,
                ' and "(1 items)" at the end.
                If (html.Length > 0) Then
                    html.Append("</div>")
                    html.Replace("[0]", counting.ToString())
                    groups.Add(counting)
                    counting = 1
                End If
                html.Append("<div class='Libsection'><div class='Libsectionheader'>" & displayDate & "<span class='Libsubhead'>([0] items)</span></div>")
                lastDate = displayDate
            End If

            Dim innerHtml As String

            Dim title As String = objPhotoInfo.Title
            ' The title is encoded twice. It is HTML-encoded for the title attribute. For the
            ' script argument it is HTML-encoded first and then escaped by ScriptString, so quotes
            ' cannot end the onclick string.
            Dim titleAttr As String = HttpUtility.HtmlEncode(title)
            Dim titleArg As String = ScriptString(HttpUtility.HtmlEncode(title))
            Dim tnSrcAttr As String = HttpUtility.HtmlEncode(objPhotoInfo.TnSrc)

            ' Images open through hs.expand in a slideshow group numbered by ModuleId. Other media
            ' with a Src go to hsExpandMedia with the type name, the source, the size and the
            ' HTML5 flag. Media without a Src go to hsExpand with their HTML content.
            If objPhotoInfo.MediaType = MediaType.Image Then
                innerHtml = "<a class='highslide' href=""" & HttpUtility.HtmlEncode(objPhotoInfo.Src) & """ onclick='return hs.expand(this, {slideshowGroup: " & ModuleId.ToString() & ", captionText:""" & titleArg & """})'><img border='0' src=""" & tnSrcAttr & """ title=""" & titleAttr & """ />"
            Else
                If objPhotoInfo.Src <> "" Then
                    innerHtml = "<a class='highslide' href='javascript:void(0);' onclick='return hsExpandMedia(this, """ & titleArg & """,""" & CType(objPhotoInfo.MediaType, MediaType).ToString() & """,""" & ScriptString(objPhotoInfo.Src) & """, " & objPhotoInfo.MediaWidth.ToString() & ", " & objPhotoInfo.MediaHeight.ToString() & "," & Me.UseHtml5OrNot & ")'><img border='0' src=""" & tnSrcAttr & """ title=""" & titleAttr & """ />"
                Else
                    innerHtml = "<a class='highslide' href='javascript:void(0);' onclick='return hsExpand(this, """ & titleArg & """,""" & Utility.HandleHtmlTokens(objPhotoInfo.HtmlContent) & """)'><img border='0' src=""" & tnSrcAttr & """ title=""" & titleAttr & """ />"
                End If
            End If

            innerHtml += "</a>"
            html.Append("<span class='Libmedia'>" & innerHtml & "</span>")
        Next
        ' Closes the last section. No section was ever opened if the list is empty, and the length
        ' check skips this step in that case.
        If (html.Length > 0) Then
            html.Append("</div>")
            html.Replace("[0]", counting.ToString())
        End If
        lblData.Text = html.ToString()
    End Sub

    Private Shared Function ScriptString(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In value
            If Char.IsLetterOrDigit(c) OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Remaining-item counter for an album. Before anything is stored, reading it returns the
    ''' album's Photos value. The setter stores the given value the first time. After that it
    ''' subtracts the given value from the stored one, which is how the "-=" in GenerateDataXml is
    ''' combined with the prior read.
    ''' </summary>
    Private Property AlbumItemsLeft(ByVal objAlbumInfo As AlbumInfo) As Integer
        Get
            If htAlbumItemsLeft Is Nothing Then
                htAlbumItemsLeft = New Hashtable
            End If

            If htAlbumItemsLeft.Contains(objAlbumInfo.ItemId) Then
                Return CInt(htAlbumItemsLeft(objAlbumInfo.ItemId))
            Else
                Return objAlbumInfo.Photos
            End If
        End Get
        Set(ByVal Value As Integer)
            If htAlbumItemsLeft Is Nothing Then
                htAlbumItemsLeft = New Hashtable
            End If

            If htAlbumItemsLeft.Contains(objAlbumInfo.ItemId) Then
                htAlbumItemsLeft(objAlbumInfo.ItemId) = CInt(htAlbumItemsLeft(objAlbumInfo.ItemId)) - Value
            Else
                htAlbumItemsLeft.Add(objAlbumInfo.ItemId, Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds the full gallery document, with a gallery root and four category elements: images,
    ''' videos, audios and flashs. Each category is filled by walking the album tree from parent id
    ''' 0 with the matching media type. LeftMenu looks up these element names by XPath, so they must
    ''' stay the same.
    ''' </summary>
    Public Function GetDataXml() As XmlDocument
        Dim objXml As New XmlDocument()
        objXml.AppendChild(objXml.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
        Dim galleryNode As XmlElement = objXml.CreateElement("gallery")
        objXml.AppendChild(galleryNode)

        Dim imagesNode As XmlElement = objXml.CreateElement("images")
        galleryNode.AppendChild(imagesNode)
        Me.GenerateDataXml(objXml, imagesNode, 0, MediaType.Image)

        Dim videosNode As XmlElement = objXml.CreateElement("videos")
        galleryNode.AppendChild(videosNode)
        Me.GenerateDataXml(objXml, videosNode, 0, MediaType.Video)

        Dim audiosNode As XmlElement = objXml.CreateElement("audios")
        galleryNode.AppendChild(audiosNode)
        Me.GenerateDataXml(objXml, audiosNode, 0, MediaType.Audio)

        Dim flashsNode As XmlElement = objXml.CreateElement("flashs")
        galleryNode.AppendChild(flashsNode)
        Me.GenerateDataXml(objXml, flashsNode, 0, MediaType.Flash)

        Return objXml
    End Function

    ''' <summary>
    ''' Recursively adds album elements under parentNode and returns how many items were written
    ''' below it. Parent albums are only appended when their subtree produced at least one item, so
    ''' empty branches never reach the menu. Leaf albums list only photos of the requested media
    ''' type.
    ''' </summary>
    Protected Function GenerateDataXml(ByVal objXml As XmlDocument, ByVal parentNode As XmlElement, ByVal parentId As Integer, ByVal mType As MediaType) As Integer
        Dim albums As ArrayList = Me.ListAlbums(parentId)
        Dim itemCount As Integer = 0
        For index As Integer = 0 To albums.Count - 1
            Dim objAlbumInfo As AlbumInfo = CType(albums(index), AlbumInfo)
            Dim albumNode As XmlElement = objXml.CreateElement("album")
            If objAlbumInfo.SubAlbums > 0 Then ' this is a parent album
                Dim iSubCount As Integer = Me.GenerateDataXml(objXml, albumNode, objAlbumInfo.ItemId, mType)
                If iSubCount > 0 Then
                    itemCount += iSubCount
                    Me.XmlAlbumNode(albumNode, objAlbumInfo)
                    parentNode.AppendChild(albumNode)
                End If
            ElseIf objAlbumInfo.Photos > 0 Then ' this is an end album
                ' An album whose counter has already reached zero is skipped without querying its
                ' photos.
                If Me.AlbumItemsLeft(objAlbumInfo) <= 0 Then
                    itemCount += 0
                Else
                    Dim photos As ArrayList = Me.ListPhotos(objAlbumInfo.ItemId, CType(mType, Integer), False)
                    If photos.Count > 0 Then
                        Me.XmlAlbumNode(albumNode, objAlbumInfo)
                        parentNode.AppendChild(albumNode)
                        For p As Integer = 0 To photos.Count - 1
                            Dim objPhotoInfo As PhotoInfo = CType(photos(p), PhotoInfo)
                            Dim photoNode As XmlElement = objXml.CreateElement("photo")
                            Me.XmlPhotoNode(photoNode, objPhotoInfo)
                            albumNode.AppendChild(photoNode)
                        Next

                        itemCount += photos.Count
                        ' The count is taken from the counter through AlbumItemsLeft's setter
                        ' rules. The table is shared across the four media-type passes.
                        Me.AlbumItemsLeft(objAlbumInfo) -= photos.Count
                    End If
                End If
            End If
        Next
        Return itemCount
    End Function

    ''' <summary>
    ''' Writes the album's id and title. The photos attribute is filled from the album's SubAlbums
    ''' value.
    ''' </summary>
    Protected Sub XmlAlbumNode(ByVal objElement As XmlElement, ByVal objAlbumInfo As AlbumInfo)
        objElement.SetAttribute("id", objAlbumInfo.ItemId.ToString())
        objElement.SetAttribute("title", objAlbumInfo.Title)
        objElement.SetAttribute("photos", objAlbumInfo.SubAlbums.ToString())
    End Sub

    ''' <summary>
    ''' Serialises one item with formatted source, thumbnail and resource paths from
    ''' FormatedFilePaths. GetPhotosFromPath later reads back exactly these attribute names.
    ''' </summary>
    Protected Sub XmlPhotoNode(ByVal objElement As XmlElement, ByVal objPhotoInfo As PhotoInfo)
        Dim formatedFilePath As String = "", formatedTnFilePath As String = "", formatedResName As String = ""
        Me.FormatedFilePaths(objPhotoInfo, formatedFilePath, formatedTnFilePath, formatedResName)

        objElement.SetAttribute("id", objPhotoInfo.ItemId.ToString())
        objElement.SetAttribute("title", objPhotoInfo.Title)
        objElement.SetAttribute("src", formatedFilePath)
        objElement.SetAttribute("tnSrc", formatedTnFilePath)
        objElement.SetAttribute("type", objPhotoInfo.MediaType.ToString())

        ' Non-image items with a resource name get the resource and its size. Items without one
        ' get their HTML content instead.
        If objPhotoInfo.MediaType <> MediaType.Image Then
            If objPhotoInfo.ResName <> "" Then
                objElement.SetAttribute("resName", formatedResName)
                objElement.SetAttribute("mediaWidth", objPhotoInfo.MediaWidth.ToString())
                objElement.SetAttribute("mediaHeight", objPhotoInfo.MediaHeight.ToString())
            Else
                objElement.SetAttribute("htmlContent", objPhotoInfo.HtmlContent)
            End If
        End If
        ' takenDate holds the real taken date only when grouping is by taken date and a date is
        ' set. Otherwise it falls back to the created date. Dates are written in short date
        ' format, which GetPhotosFromPath parses back with SafeToDate.
        If GroupByTakenDate = "takenDate" Then
            If (objPhotoInfo.TakenDate <> Nothing) Then
                objElement.SetAttribute("takenDate", objPhotoInfo.TakenDate.ToShortDateString())
            Else
                objElement.SetAttribute("takenDate", objPhotoInfo.CreatedDate.ToShortDateString())
            End If
        Else
            objElement.SetAttribute("takenDate", objPhotoInfo.CreatedDate.ToShortDateString())
        End If
        objElement.SetAttribute("createdDate", objPhotoInfo.CreatedDate.ToShortDateString())
    End Sub

    ''' <summary>
    ''' Flattens an XML subtree into PhotoInfo objects. Elements with children are album containers
    ''' and are recursed into. Elements without children become items, but only if they carry a type
    ''' attribute, so an empty album element is skipped.
    ''' </summary>
    Private Sub GetPhotosFromPath(ByVal nodes As XmlNodeList, ByVal lstPhotos As ArrayList)
        For index As Integer = 0 To nodes.Count - 1
            Dim node As XmlElement = CType(nodes(index), XmlElement)
            If node.ChildNodes.Count = 0 Then
                Dim typeName As String = node.GetAttribute("type")
                If typeName = "" Then Continue For
                Dim photo As New PhotoInfo
                photo.ItemId = Utility.SafeParse(node.GetAttribute("id"))
                ' Enum.Parse accepts either a member name or a numeric string, so both forms of
                ' the type attribute can be read.
                photo.MediaType = CInt(System.Enum.Parse(GetType(MediaType), node.GetAttribute("type")))
                If photo.MediaType <> MediaType.Image Then
                    photo.ResName = node.GetAttribute("resName")
                    photo.MediaWidth = Utility.SafeParse(node.GetAttribute("mediaWidth"))
                    photo.MediaHeight = Utility.SafeParse(node.GetAttribute("mediaHeight"))
                    photo.HtmlContent = node.GetAttribute("htmlContent")
                End If

                photo.Title = node.GetAttribute("title")
                photo.Src = node.GetAttribute("src")
                photo.TnSrc = node.GetAttribute("tnSrc")
                photo.TakenDate = Utility.SafeToDate(node.GetAttribute("takenDate"))
                photo.CreatedDate = Utility.SafeToDate(node.GetAttribute("createdDate"))

                lstPhotos.Add(photo)
            Else
                Me.GetPhotosFromPath(node.ChildNodes, lstPhotos)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the section label for an item. The grouping settings are read on the first call only,
    ''' and _compareDateBy being empty is the trigger. "year" gives the four-digit year, "month" the
    ''' full month name plus year, and "day" the long date. Any other value returns Nothing.
    ''' </summary>
    Private Function GetDisplayDate(ByVal objPhotoInfo As PhotoInfo) As String
        If _compareDateBy = "" Then
            _compareDateField = Me("MediaLibrary_GroupDate")
            _compareDateBy = Me("MediaLibrary_GroupMediaBy")
        End If

        Dim compareDate As DateTime

        If _compareDateField = "takenDate" Then
            ' A TakenDate equal to Nothing is the DateTime default value. Such items are grouped
            ' by their created date instead.
            If objPhotoInfo.TakenDate = Nothing Then
                compareDate = objPhotoInfo.CreatedDate
            Else
                compareDate = objPhotoInfo.TakenDate
            End If
        Else
            compareDate = objPhotoInfo.CreatedDate
        End If
        Dim strDay As String = Nothing
        If _compareDateBy = "year" Then
            strDay = compareDate.ToString("yyyy")
        ElseIf _compareDateBy = "month" Then
            strDay = compareDate.ToString("MMMM, yyyy")
        ElseIf _compareDateBy = "day" Then
            strDay = compareDate.ToLongDateString()
        End If
        Return strDay
    End Function

    ''' <summary>
    ''' Computed once per instance. While the field is still Nothing, it is handed to
    ''' Utility.GetUserRoleArray on the first read, and the field is returned from then on.
    ''' </summary>
    Public ReadOnly Property UserRoleNameArray() As String()
        Get
            If _userRoleNameArray Is Nothing Then
                Utility.GetUserRoleArray(Me.UserInfo, Me.PortalId, Me.ModuleId, Me(UPGSettingKey_Boolean.SetPermissionByUser), _userRoleNameArray)
            End If
            Return _userRoleNameArray
        End Get
    End Property

    ''' <summary>
    ''' Returns the virtual URL of the cached gallery XML and creates the file if it is absent. The
    ''' file name varies by mode so that different audiences never share a cache: personal and
    ''' profile galleries add a per-user key, and the normal mode with view permission adds a hash
    ''' of the user's roles. Callers MapPath the result.
    ''' </summary>
    Protected ReadOnly Property XmlPath() As String
        Get
            If _xmlPath = "" Then
                Dim homeDirectory As String = PortalSettings.HomeDirectory + Me.ServerPath.Replace("\", "/")
                Dim cachePath As String = PortalSettings.HomeDirectoryMapPath + Me.ServerPath & "\Cache\"
                Dim fileName As String = Me.PreferedPresentation(UserId).Name
                Dim nProfileCacheFlushThreshold As Integer = -1

                If Me.GalleryMode = RunMode.PersonalGallery Then
                    fileName += ".PG." + Me.UserKeyId.ToString()
                ElseIf Me.GalleryMode = RunMode.ProfileIntegration Then
                    fileName += ".PI." + Me.UserKeyId.ToString()
                    ' The profile mode cache lifetime is in minutes, and negative values are
                    ' clamped to 0. A value of 0 makes any existing file count as expired, so it
                    ' is rebuilt on each fresh instance. Other modes keep -1 and skip the expiry
                    ' check.
                    nProfileCacheFlushThreshold = RenteRen.UltraPhotoGallery.Utility.SafeParse(Utility.GetUMGDefault("ProfileModeGenerationInterval"))
                    If nProfileCacheFlushThreshold < 0 Then nProfileCacheFlushThreshold = 0
                ElseIf Me.GalleryMode = RunMode.Normal Then
                    If Me(UPGSettingKey_Boolean.ViewPermission) Then
                        Dim roles() As String = Me.UserRoleNameArray
                        If roles.Length > 0 Then
                            ' Role names are joined with commas, hashed, and stripped of dashes.
                            ' Names over 50 characters keep their first and last 25 characters,
                            ' which leaves 50.
                            fileName += "." + MD5.EncryptString(Join(roles, ",")).Replace("-", "")
                            If fileName.Length > 50 Then
                                fileName = fileName.Substring(0, 25) + fileName.Substring(fileName.Length - 25, 25)
                            End If
                        End If
                    End If
                End If
                fileName += ".xml"

                If nProfileCacheFlushThreshold >= 0 Then
                    If File.Exists(cachePath & fileName) Then
                        Dim fileInfo As New System.IO.FileInfo(cachePath & fileName)
                        If fileInfo.LastWriteTime.AddMinutes(nProfileCacheFlushThreshold) < DateTime.Now Then
                            ' delete old xml file if it's expired
                            File.Delete(cachePath & fileName)
                        End If
                    End If
                End If
                ' The URL is cached in _xmlPath even when the file already existed, so later reads
                ' in this instance skip all file checks.
                Dim cacheUrl As String = homeDirectory & "/Cache/" & fileName
                If Not File.Exists(cachePath & fileName) Then
                    RenteRen.UltraPhotoGallery.Utility.EnsureDirectory(cachePath)
                    Dim objXml As XmlDocument = GetDataXml()
                    objXml.Save(cachePath & "\" & fileName)
                End If
                _xmlPath = cacheUrl
            End If
            Return _xmlPath
        End Get
    End Property

    ''' <summary>
    ''' Falls back to "rounded-white" when no Highslide theme setting is stored.
    ''' </summary>
    Protected ReadOnly Property Theme() As String
        Get
            Dim themeName As String = Me("Highslide_Theme")
            If themeName = "" Then themeName = "rounded-white"
            Return themeName
        End Get
    End Property

    Protected ReadOnly Property WrapperClass() As String
        Get
            Return Me("Highslide_WrapperClass")
        End Get
    End Property

    ''' <summary>
    ''' Builds the album navigation HTML from the cached XML and regenerates the file if it is
    ''' missing. It reads the child albums of each of the four category elements. The root "all"
    ''' entry is left open by AppendNode and closed by the final "&lt;/div&gt;", so every category
    ''' menu nests inside it.
    ''' </summary>
    Public ReadOnly Property LeftMenu() As String
        Get

            Dim xmlFile As String = Me.Server.MapPath(Me.XmlPath)
            Dim funcxmlData As XmlDocument
            Dim imagesNodes As XmlNodeList
            If Not File.Exists(xmlFile) Then
                funcxmlData = GetDataXml()
                funcxmlData.Save(xmlFile)
            Else
                funcxmlData = RenteRen.UltraPhotoGallery.Utility.ReadXML(xmlFile)
            End If

            imagesNodes = funcxmlData.DocumentElement.SelectNodes("//gallery/images")(0).ChildNodes
            Dim videosNodes As XmlNodeList = funcxmlData.DocumentElement.SelectNodes("//gallery/videos")(0).ChildNodes
            Dim audiosNodes As XmlNodeList = funcxmlData.DocumentElement.SelectNodes("//gallery/audios")(0).ChildNodes
            Dim flashsNodes As XmlNodeList = funcxmlData.DocumentElement.SelectNodes("//gallery/flashs")(0).ChildNodes

            Dim allListingName As String = ""
            ' The order of the checks matters. Images plus videos with no audio or flash also
            ' satisfies the next line, so this case must be tested first. Each match jumps past
            ' the rest, and "NoMedias" is only reached when all four lists are empty.
            If imagesNodes.Count > 0 And videosNodes.Count > 0 And audiosNodes.Count + flashsNodes.Count = 0 Then allListingName = Localize("AllPhotosAndVideos") : GoTo CONSTUCT_HTML
            If imagesNodes.Count > 0 And videosNodes.Count + audiosNodes.Count + flashsNodes.Count > 0 Then allListingName = Localize("AllPhotosAndMedias") : GoTo CONSTUCT_HTML
            If imagesNodes.Count > 0 Then allListingName = Localize("AllPhotos") : GoTo CONSTUCT_HTML
            If videosNodes.Count + audiosNodes.Count + flashsNodes.Count > 0 Then allListingName = Localize("AllMedias") : GoTo CONSTUCT_HTML

            allListingName = Localize("NoMedias")

CONSTUCT_HTML:
            Dim builder As New System.Text.StringBuilder
            AppendNode(builder, "", ResolveUrl("images/icon_medias.png"), allListingName, False)
            LoadMenu(builder, imagesNodes, ResolveUrl("images/icon_pictures.png"), Localize("Photos"), "/images")
            LoadMenu(builder, videosNodes, ResolveUrl("images/icon_videos.png"), Localize("Videos"), "/videos")
            LoadMenu(builder, audiosNodes, ResolveUrl("images/icon_audios.png"), Localize("Audios"), "/audios")
            LoadMenu(builder, flashsNodes, ResolveUrl("images/icon_flashs.png"), Localize("Flashs"), "/flashs")
            builder.Append("</div>")
            Return builder.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Emits one category entry and its albums, and skips categories with no albums. The category
    ''' entry stays open until the closing "&lt;/div&gt;" at the end, so its albums nest inside it.
    ''' </summary>
    Private Sub LoadMenu(ByVal menu As System.Text.StringBuilder, ByVal startingNodes As XmlNodeList, ByVal image As String, ByVal title As String, ByVal path As String)
        If startingNodes.Count = 0 Then Return
        AppendNode(menu, path, image, title, False)
        ' With exactly one top-level album, only a single closed entry for that album is written,
        ' and that happens only when its first child is an album element. With several top-level
        ' albums, each one is expanded through BuildMenu.
        If startingNodes.Count = 1 Then
            Dim nodeRoot As XmlElement = CType(startingNodes(0), XmlElement)
            Dim nodeFirstAlbum As XmlElement = CType(nodeRoot.ChildNodes(0), XmlElement)
            If nodeFirstAlbum.Name = "album" Then
                AppendNode(menu, path + "/album[@id=" + nodeRoot.GetAttribute("id") + "]", ResolveUrl("images/icon_album.png"), nodeRoot.GetAttribute("title"), True)
            Else
                ' this case should never happen
            End If
        Else
            For index As Integer = 0 To startingNodes.Count - 1
                Dim node As XmlElement = CType(startingNodes(index), XmlElement)
                BuildMenu(menu, node, path)
            Next
        End If
        menu.Append("</div>")
    End Sub

    Private Sub BuildMenu(ByVal builder As System.Text.StringBuilder, ByVal node As XmlElement, ByVal path As String)
        If node.ChildNodes(0).Name = "photo" Then
            AppendNode(builder, path + "/album[@id=" + node.GetAttribute("id") + "]", ResolveUrl("images/icon_album.png"), node.GetAttribute("title"), True)
        Else
            AppendNode(builder, path + "/album[@id=" + node.GetAttribute("id") + "]", ResolveUrl("images/icon_album.png"), node.GetAttribute("title"), False)
            For c As Integer = 0 To node.ChildNodes.Count - 1
                Dim childNode As XmlElement = CType(node.ChildNodes(c), XmlElement)
                BuildMenu(builder, childNode, path + "/album[@id=" + node.GetAttribute("id") + "]")
            Next
            builder.Append("</div>")
        End If
    End Sub


    ''' <summary>
    ''' Opens a menu div holding a link and its icon. An empty path marks the root entry. A path
    ''' equal to the current text box value adds the Libcurrent class. The path goes into the link's
    ''' title attribute for the client-side LibOpen handler. When closeTag is False the div stays
    ''' open, and the caller must close it.
    ''' </summary>
    Private Sub AppendNode(ByVal builder As System.Text.StringBuilder, ByVal path As String, ByVal image As String, ByVal title As String, ByVal closeTag As Boolean)
        Dim style As String = ""
        If (path = "") Then
            style += "Libroot"
        End If
        If path = Me.txtMediaPath.Text Then
            style += " Libcurrent"
        End If
        If style.Trim() <> "" Then
            builder.Append("<div class='" & style.Trim() & "'>")
        Else
            builder.Append("<div>")
        End If
        builder.Append("<a title=""" + HttpUtility.HtmlEncode(path) + """ class='verticalMiddle' href='javascript:void(0);' onclick=""LibOpen(this)""><img src='" + image + "' /> " + HttpUtility.HtmlEncode(title) + "</a>")
        If closeTag Then
            builder.Append("</div>")
        End If
    End Sub

    ''' <summary>
    ''' Lowercased "true" or "false", so it can be inserted directly as a JavaScript boolean literal
    ''' in hsExpandMedia calls.
    ''' </summary>
    Public ReadOnly Property UseHtml5OrNot() As String
        Get
            If _useHtml5OrNot = "" Then
                _useHtml5OrNot = Me.UseHtml5.ToString().ToLower()
            End If
            Return _useHtml5OrNot
        End Get
    End Property

    ''' <summary>
    ''' Reads the same MediaLibrary_GroupDate setting that GetDisplayDate uses. This keeps the
    ''' takenDate written to the XML in line with how sections are grouped.
    ''' </summary>
    Public ReadOnly Property GroupByTakenDate() As String
        Get
            If _groupByTakenDate = "" Then
                _groupByTakenDate = Me("MediaLibrary_GroupDate")
            End If
            Return _groupByTakenDate
        End Get
    End Property
End Class
