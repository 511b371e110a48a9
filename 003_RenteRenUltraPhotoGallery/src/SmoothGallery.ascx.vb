Imports LORSARIA.BIZ
Imports LORSARIA.BIZ.VersionUtil
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports System.IO
Imports System.Text

Public MustInherit Class SmoothGallery

    Inherits DisplayCtlBase

#Region "Protected Properties"

    ''' <summary>
    ''' Builds the gallery markup: one galleryElement div per album with photos, each holding
    ''' imageElement divs, inside a single myGallerySet container.
    ''' </summary>
    Public ReadOnly Property DataHtml() As String
        Get

            ' work out the onclick action
            Dim OnClickAction As String
            ' The setting is lowercased so the action names below match regardless of case.
            OnClickAction = Me("SmoothGallery_WhenClickOnPhoto").ToLower

            Dim sb As New StringBuilder()
            Dim ReadMore As String
            ReadMore = Localize("ReadMore")

            ' The outer container takes its inline size from GalleryWidthEx and GalleryHeightEx
            ' and is closed after every album has been written.
            sb.Append("<div id='myGallerySet' style='width:" & GalleryWidthEx.ToString & ";height:" & GalleryHeightEx.ToString & ";text-align:left;'>" & vbCrLf)

            Dim albums As ArrayList
            ' Parent id 0 is used here, and album ItemIds are used below to fetch child lists.
            albums = ListAlbums(0)

            'get all albums recursively
            If albums.Count > 0 Then
                ' Flattens the tree into a list of albums. An album with sub-albums is removed,
                ' and in both branches ListAlbums of that album's ItemId is inserted at index i.
                ' The pass repeats until the entry reached at the last index has no sub-albums.
                While True
                    For i As Integer = 0 To albums.Count - 1
                        Dim tempalb As AlbumInfo
                        tempalb = CType(albums(i), AlbumInfo)
                        If tempalb.SubAlbums > 0 Then
                            albums.RemoveAt(i)
                        Else
                            If i = albums.Count - 1 Then
                                Exit While
                            End If
                        End If
                        albums.InsertRange(i, ListAlbums(tempalb.ItemId))
                    Next
                End While
            End If

            ' loop and add photos
            For x As Integer = 0 To albums.Count - 1

                ' get album
                Dim oAlbum As AlbumInfo
                oAlbum = CType(albums(x), AlbumInfo)

                ' get photos inside album
                Dim photos As ArrayList
                ' Photos are loaded separately for each album in the flattened list.
                photos = ListPhotos(oAlbum.ItemId, 1, True)

                ' Albums without photos produce no markup at all.
                If photos.Count > 0 Then

                    ' add album
                    sb.Append("<div id='gallery" & oAlbum.ItemId.ToString & "' class='galleryElement'>" & vbCrLf)

                    ' add title
                    sb.Append("<h2>" & HttpUtility.HtmlEncode(oAlbum.Title) & "</h2>" & vbCrLf)

                    ' loop and add photos
                    For c As Integer = 0 To photos.Count - 1

                        ' get photo
                        Dim oPhoto As PhotoInfo
                        oPhoto = CType(photos(c), PhotoInfo)

                        ' get file paths
                        Dim LargeFilePath As String = ""
                        Dim ThumbnailFilePath As String = ""
                        Dim ExtensionImgPath As String = ""
                        ' The three paths start empty, so any path the call leaves untouched is
                        ' written as an empty attribute.
                        FormatedFilePaths(oPhoto, LargeFilePath, ThumbnailFilePath, ExtensionImgPath)

                        sb.Append("<div class='imageElement'>" & vbCrLf)

                        ' photo title
                        Dim imgHeader As String
                        imgHeader = "<h3>" & HttpUtility.HtmlEncode(oPhoto.Title)

                        ' is there a link.
                        Dim Link As String
                        ' A non-empty link adds a localized ReadMore anchor to the header and is
                        ' also the target for the link click action.
                        Link = oPhoto.SafeLink

                        If Link <> "" Then
                            imgHeader &= " <a href='" & Link & "' target='_blank'><font class='UMGKeyword'>" & ReadMore & "</font></a>" & vbCrLf
                        End If
                        imgHeader &= "</h3>" & vbCrLf
                        sb.Append(imgHeader)

                        'add photo description
                        sb.Append("<p>" & HttpUtility.HtmlEncode(oPhoto.Description) & "</p>" & vbCrLf)

                        'onclickaction
                        Dim TargerUrl As String = ""
                        ' For example, if the setting is "link" and SafeLink is empty, TargerUrl
                        ' stays empty and falls back to the large image below. For "save", the URL
                        ' carries the portal id and the large path in its Src parameter.
                        If OnClickAction = "open" Then
                            TargerUrl = LargeFilePath
                        ElseIf OnClickAction = "save" Then
                            TargerUrl = ModulePath & "Save.aspx?portalId=" & PortalSettings.PortalId.ToString & "&Src=" & LargeFilePath
                        ElseIf OnClickAction = "link" Then
                            If Link <> "" Then TargerUrl = Link
                        ElseIf OnClickAction = "download" Then
                            ' The download target is only built when the photo has a ResName, and
                            ' it passes the photo's ItemId rather than a path.
                            If oPhoto.ResName <> "" Then
                                TargerUrl = ModulePath & "SafeDownload.aspx?portalId=" & PortalSettings.PortalId.ToString & "&DownloadId=" & oPhoto.ItemId.ToString
                            End If
                        End If

                        ' Any unrecognised action or unmet condition ends up opening the large
                        ' image.
                        If TargerUrl = "" Then TargerUrl = LargeFilePath

                        ' add open
                        sb.Append("<a href='" & TargerUrl & "' title='open image' class='open'></a>" & vbCrLf)

                        'add the full/thumbnail images
                        sb.Append("<img src='" & LargeFilePath & "' class='full' id='" & oPhoto.ItemId.ToString & "' />" & vbCrLf)
                        ' The full image carries the photo ItemId as its element id, while the
                        ' thumbnail has none.
                        sb.Append("<img src='" & ThumbnailFilePath & "' class='thumbnail' />" & vbCrLf)

                        sb.Append("</div>" & vbCrLf)

                    Next

                    sb.Append("</div>" & vbCrLf)
                End If

            Next

            sb.Append("</div>" & vbCrLf)

            Return sb.ToString

        End Get
    End Property

    ''' <summary>
    ''' Returns an options fragment that begins with a comma, so it can be appended after existing
    ''' options. For example, "fade" gives ",defaultTransition: 'fade'", and an empty setting adds
    ''' nothing.
    ''' </summary>
    Protected ReadOnly Property Transition() As String
        Get
            Dim TheTransition As String
            TheTransition = Me("SmoothGallery_Transition")

            If TheTransition <> "" Then
                Return ",defaultTransition: '" & TheTransition & "'"
            Else
                Return ""
            End If

        End Get
    End Property

#End Region

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The script check runs only on the first request, not on postbacks.
        If Page.IsPostBack = False Then

            ' check if the gallery script files are installed
            If File.Exists(Server.MapPath("~/DesktopModules/UltraMediaGallery/Scripts/smoothgallery/jd.gallery.js")) = False Then

                ' hide the software and display the requirement message
                pnlSmoothGallery.Visible = False
                ' When jd.gallery.js is absent from the module's scripts folder, the gallery panel
                ' is swapped for the not-installed message.
                pnlNotInstalled.Visible = True

            End If

        End If

    End Sub


#End Region

End Class
