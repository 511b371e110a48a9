#Region " Namespaces "

Imports System.IO
Imports System.Web

Imports RenteRen.License2

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Security.Roles
#End Region

''' <summary>
''' Static entry point for gallery items: listing, adding from an uploaded file, a URL or embed
''' code, updating, deleting, moving, rotating and approving them. Each add overload runs the same
''' gate in the same order: the license or trial check, then supported media type, then user quota.
''' The item then gets its approval state, goes to FileSystemController.AddPhoto, is inserted
''' through DataProvider, and finishes in PostAdd. Most list methods hand a data reader to CBO,
''' which maps columns onto properties of the named info type with matching names.
''' </summary>
Public Class PhotoController
    Inherits ControllerBase

    Public Shared Function [Get](ByVal itemId As Integer) As PhotoInfo
        ' CBO.FillObject builds one PhotoInfo from the reader's first row.
        Return CType(CBO.FillObject(DataProvider.Instance.GetPhoto(itemId), GetType(PhotoInfo)), PhotoInfo)
    End Function

    Public Shared Function List(ByVal albumId As Integer, ByVal approvedOnly As Boolean) As ArrayList
        ' Maps the flag to PhotoStatus value 1 when approvedOnly is set and to value 2 otherwise.
        ' It then calls the four-argument overload with media type 0 and directFileOnly False.
        Return List(albumId, CType(IIf(approvedOnly, 1, 2), PhotoStatus), 0, False)
    End Function

    Public Shared Function List(ByVal albumId As Integer, ByVal status As PhotoStatus, ByVal mediaType As Integer, ByVal directFileOnly As Boolean) As ArrayList
        ' The status, media type and direct-file filters are all passed straight to the data
        ' provider, which does the filtering.
        Return CBO.FillCollection(DataProvider.Instance.ListPhoto(albumId, status, mediaType, directFileOnly), GetType(PhotoInfo))
    End Function

    Public Shared Function List(ByVal moduleId As Integer, ByVal albumId As Integer, ByVal max As Integer, ByVal sortBy As String, ByVal mediaType As Integer) As ArrayList
        ' Sorting, row limit and media filtering happen in the data provider; this method only
        ' maps the rows.
        Return CBO.FillCollection(DataProvider.Instance.ListPhoto(moduleId, albumId, max, sortBy, mediaType), GetType(PhotoInfo))
    End Function

    Public Shared Function ListByDownload(ByVal albumId As Integer, ByVal downloadId As Integer) As ArrayList
        ' Returns the photos of an album that share the given download id.
        Return CBO.FillCollection(DataProvider.Instance.ListPhotoByDownloadId(albumId, downloadId), GetType(PhotoInfo))
    End Function

    Public Shared Function ListByUserId(ByVal moduleId As Integer, ByVal userId As Integer, ByVal mediaType As Integer) As ArrayList
        ' HaveQuotaToAdd counts with this overload, passing MediaType.All, so that every item a
        ' user added to the module counts against the quota.
        Return CBO.FillCollection(DataProvider.Instance.ListPhotoByUserId(moduleId, userId, mediaType), GetType(PhotoInfo))
    End Function

    Public Shared Function ListByUserId(ByVal albumId As Integer, ByVal userId As Integer, ByVal status As PhotoStatus, ByVal mediaType As Integer, ByVal directFileOnly As Boolean) As ArrayList
        ' This overload takes an album id, unlike the three-argument one, which takes a module id;
        ' both reach the same provider method name with different argument lists.
        Return CBO.FillCollection(DataProvider.Instance.ListPhotoByUserId(albumId, userId, status, mediaType, directFileOnly), GetType(PhotoInfo))
    End Function

    Public Shared Function ListModeratablePhoto(ByVal userInfo As UserInfo, ByVal moduleId As Integer, ByVal portalId As Integer) As ArrayList
        ' Collects pending photos from each album of the module where the user may moderate.
        Dim photoList As New ArrayList
        Dim albumList As ArrayList = AlbumController.List(moduleId)
        Dim objAlbum As AlbumInfo
        For i As Integer = 0 To albumList.Count - 1
            objAlbum = CType(albumList(i), AlbumInfo)
            ' A user sees an album's pending photos with Manage or Approval permission on that
            ' album; a superuser sees every album's pending photos.
            If AlbumController.HasPermission(objAlbum, userInfo, PermissionType.Manage) Or AlbumController.HasPermission(objAlbum, userInfo, PermissionType.Approval) Or userInfo.IsSuperUser Then
                ' Only items in PhotoStatus.Pending are gathered, album by album, into one flat
                ' list in album order.
                Dim tmpPhotoList As ArrayList = List(objAlbum.ItemId, PhotoStatus.Pending, 0, False)
                photoList.AddRange(tmpPhotoList)
            End If
        Next
        Return photoList
    End Function

    Public Shared Function ListAll(ByVal moduleId As Integer, ByVal userId As Integer, ByVal [status] As PhotoStatus) As ArrayList
        ' Returns every photo in the module for the given user and status, as filtered by the data
        ' provider.
        Return CBO.FillCollection(DataProvider.Instance.ListAllPhoto(moduleId, userId, [status]), GetType(PhotoInfo))
    End Function

    Public Shared Function ListByModuleId(ByVal moduleId As Integer, ByVal portalId As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal useTakendate As Boolean, ByVal mediaType As Integer) As ArrayList
        ' Rows map onto PhotoCalendarInfo rather than PhotoInfo. useTakendate picks which date
        ' column the provider compares with the start and end range.
        Return CBO.FillCollection(DataProvider.Instance.ListPhotoByModuleId(moduleId, portalId, startDate, endDate, useTakendate, mediaType), GetType(PhotoCalendarInfo))
    End Function

    Public Shared Function ListByTagId(ByVal tagId As Integer) As ArrayList
        ' Looks photos up by the numeric id of a tag.
        Return CBO.FillCollection(DataProvider.Instance.ListPhotoByTagId(tagId), GetType(PhotoInfo))
    End Function

    Public Shared Function ListByTag(ByVal tag As String) As ArrayList
        ' Looks photos up by the tag text rather than its id.
        Return CBO.FillCollection(DataProvider.Instance.ListPhotoByTag(tag), GetType(PhotoInfo))
    End Function

    Public Shared Function ListTransferablePhoto(ByVal maxItems As Integer) As ArrayList
        ' The maximum row count goes to the provider; which photos count as transferable is
        ' decided there.
        Return CBO.FillCollection(DataProvider.Instance.ListTransferablePhoto(maxItems), GetType(PhotoInfo))
    End Function

    Public Shared Function Search(ByVal portalId As Integer, ByVal keyword As String, ByVal wordMode As Boolean, ByVal searchInGallery As Integer) As ArrayList
        ' Search results map onto PhotoSearchInfo. The keyword, wordMode and gallery scope are
        ' interpreted by the data provider.
        Return CBO.FillCollection(DataProvider.Instance.Search(portalId, keyword, wordMode, searchInGallery), GetType(PhotoSearchInfo))
    End Function

    Public Shared Function HaveQuotaToAdd(ByVal moduleId As Integer, ByVal userInfo As UserInfo) As Boolean
        ' Superusers are exempt from any quota.
        If userInfo.IsSuperUser Then Return True

        Dim userId As Integer = userInfo.UserID
        Dim quota As Integer = 0

        'get settings
        Dim objModuleController As New ModuleController
        ' Reads the quota from the module's settings; a missing key leaves quota at 0.
        Dim htSettings As Hashtable = objModuleController.GetModuleSettings(moduleId)
        If htSettings.Contains(UPGSettingKey_Int.UserQuota.ToString) Then
            ' SafeParse turns an unparsable value into the quota used below.
            quota = Utility.SafeParse(CStr(htSettings(UPGSettingKey_Int.UserQuota.ToString)))
        End If
        ' A quota of 0 or less means no limit, so the method falls through to True.
        If quota > 0 Then
            Dim exclude As String = CStr(htSettings(UPGSettingKey_String.QuotaExclude.ToString))
            ' With no exclusion roles, every non-superuser goes on to the count check below.
            If exclude = "" Then
                'all user can add
            Else
                ' The module is loaded only to find its portal, because role membership is checked
                ' per portal.
                Dim objModuleInfo As ModuleInfo = objModuleController.GetModule(moduleId, -1)
                Dim portalId As Integer = objModuleInfo.PortalID
                ' Members of any exclusion role may add items without limit.
                If Utility.IsInRole(userId, exclude, portalId) Then
                    Return True
                End If
            End If

            'count the items the user has added
            If ListByUserId(moduleId, userId, MediaType.All).Count >= quota Then
                ' With a quota of 50, a user who already has 50 items in the module is refused,
                ' and one with 49 may add one more.
                Return False
            End If
        End If
        Return True
    End Function

    Public Shared Function IsSupportedMedia(ByVal type As MediaType, ByVal moduleId As Integer) As Boolean
        ' MediaType.All is a combination rather than one kind, so it is never a supported type for
        ' a single item.
        If CInt(type) = MediaType.All Then Return False
        Dim supportTypes As Integer = 0
        ' Each media kind stays enabled unless its setting is exactly "False", so a missing
        ' setting counts as enabled.
        If Not FileSystemController.UPGSetting(moduleId, UPGSettingKey_Boolean.SupportImages.ToString) = "False" Then supportTypes = MediaType.Image Or supportTypes
        If Not FileSystemController.UPGSetting(moduleId, UPGSettingKey_Boolean.SupportVideos.ToString) = "False" Then supportTypes = MediaType.Video Or supportTypes
        If Not FileSystemController.UPGSetting(moduleId, UPGSettingKey_Boolean.SupportAudios.ToString) = "False" Then supportTypes = MediaType.Audio Or supportTypes
        If Not FileSystemController.UPGSetting(moduleId, UPGSettingKey_Boolean.SupportFlashs.ToString) = "False" Then supportTypes = MediaType.Flash Or supportTypes

        ' Bit test: every bit of type must be in supportTypes. With only images enabled, a Video
        ' type gives (Video And Image) = 0, which is not Video, so the result is False.
        If (CInt(type) And supportTypes) = CInt(type) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' This method will handle: Add photo to database, resize file, create thumbnail and add download file (if choose resize original to optimized image)
    ''' </summary>
    ''' <returns>
    ''' 0 - fail
    ''' -1 - The limit of upload files
    ''' -2 - The mediatype is not supported
    ''' -3 - Quota is not enough
    ''' </returns>
    Public Shared Function Add(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo, ByVal [file] As FileInfo, ByVal userInfo As UserInfo, ByVal notifyModerators As Boolean) As Integer
        ' The license or trial gate runs first, so nothing is deleted or written when adding is
        ' blocked.
        If Not CanAddNew Then Return -1

        Dim fileMediaType As MediaType
        ' The media type comes from the file name alone, not from the file's contents.
        fileMediaType = Utility.GetMediaType([file].Name)
        If Not IsSupportedMedia(fileMediaType, objAlbum.ModuleId) Then
            ' Only files in a managed folder are removed on rejection; files in other folders stay
            ' where they are.
            If objAlbum.ManagedFolder Then
                IO.File.Delete([file].FullName)
            End If
            Return -2
        End If

        'Is this video file an UVG flv file
        Dim isUVGFlvVideo As Boolean = False
        If fileMediaType = MediaType.Video Then
            ' Lower-cased so that the extension test below is case-insensitive.
            Dim extension As String = Path.GetExtension([file].Name).ToLower

            'if UVG integration is off, only flv/mp4 video files are added
            Dim objModuleController As New ModuleController
            ' This check runs only when the integration setting exists; without the key, any video
            ' goes through the normal path below.
            Dim moduleSettings As Hashtable = objModuleController.GetModuleSettings(objAlbum.ModuleId)
            If moduleSettings.Contains(UPGSettingKey_Boolean.UVGIntegration.ToString) Then
                Dim uvgIntegration As Boolean = Utility.SafeToBoolean(CStr(moduleSettings(UPGSettingKey_Boolean.UVGIntegration.ToString)))
                If Not uvgIntegration Then
                    ' With integration turned off, only .flv and .mp4 videos are accepted; other
                    ' video files are rejected with -2.
                    If Not (extension = ".flv" Or extension = ".mp4") Then
                        If objAlbum.ManagedFolder Then
                            IO.File.Delete([file].FullName)
                        End If
                        Return -2
                    End If
                Else
                    ' With integration turned on, every video goes through AddVideoToUVG, whatever
                    ' its extension.
                    isUVGFlvVideo = True
                End If
            End If
        End If

        ' The quota check comes after the type checks, so an unsupported file returns -2 even for
        ' a user who is over quota.
        If Not HaveQuotaToAdd(objAlbum.ModuleId, userInfo) Then
            Return -3
        End If

        Dim objPhoto As New PhotoInfo
        objPhoto.AlbumId = objAlbum.ItemId
        objPhoto.MediaType = fileMediaType

        Const ORGANIZE_SEQUENCE_MAXLENGTH As Integer = 3
        '-> get Organize Sequence
        Dim tmp_array() As String = [file].Name.Split(CChar("."))

        ' A name with at least three dot-separated parts and a leading positive number loses that
        ' prefix. "012.Sunset.jpg" splits into 3 parts and 12 > 0, so the title is "Sunset";
        ' "Sunset.jpg" has 2 parts and also gives "Sunset".
        If tmp_array.Length >= ORGANIZE_SEQUENCE_MAXLENGTH And CInt(Utility.SafeParse(tmp_array(0))) > 0 Then
            objPhoto.Title = IO.Path.GetFileNameWithoutExtension([file].Name.Substring(tmp_array(0).Length + 1))
        Else
            objPhoto.Title = IO.Path.GetFileNameWithoutExtension([file].Name)
        End If

        If isUVGFlvVideo Then
            ' The reflected video gallery sets Src and TnSrc itself; any failure there is reported
            ' as an unsupported type.
            If Not AddVideoToUVG(objFileSystemController, userInfo, objPhoto, objAlbum, [file].FullName) Then
                Return -2
            End If
        Else
            '1. Set basic info
            objPhoto.Src = [file].Name
            '2. Read PhotoTakenDate from Exif data
            ReadBasicExif([file].FullName, objPhoto)

            '3. Resize file to optimized photo
            Dim mediaPath As String = objFileSystemController.PortalRoot & objAlbum.ServerPath & "\" & [file].Name
            ' mediaPath is built from the portal root, the album's server path and the file name,
            ' so the file must already be in the album folder.
            If objPhoto.MediaType = MediaType.Image Then
                ' A download record keeping the full-size original is created only when the album
                ' auto-resizes, linking the original is enabled, and the image is larger than the
                ' album maximum.
                If objAlbum.AutoResizing And _
                                    FileSystemController.UPGSetting(objAlbum.ModuleId, UPGSettingKey_Boolean.LinkOriginalFile.ToString) = "True" And _
                                    NeedResizing(objAlbum, mediaPath) Then
                    ''Create download file to hold new original file
                    objFileSystemController.AddDownload(objPhoto, [file].Name)
                End If
            ElseIf objPhoto.MediaType = MediaType.Flash Then
                ' Flash files are measured by reading the file itself, because they have no image
                ' dimensions that System.Drawing can read.
                Dim objFlashInfo As New RenteRen.UltraVideoGallery.Flash.FlashInfo(mediaPath)
                objPhoto.MediaWidth = objFlashInfo.Width
                objPhoto.MediaHeight = objFlashInfo.Height
            End If
        End If

        ' The file's creation time becomes the item date. Times before 1900 are replaced by the
        ' current time.
        objPhoto.CreatedDate = [file].CreationTime
        If objPhoto.CreatedDate < DateTime.Parse("1900-01-01") Then
            objPhoto.CreatedDate = Now
        End If

        'photo require approval if album need approve
        objPhoto.CreatedByUser = userInfo.UserID
        ' In an album that needs approval, an item is approved at once only when the uploader
        ' holds Approval permission there.
        If objAlbum.NeedApproval Then
            If AlbumController.HasPermission(objAlbum, userInfo, PermissionType.Approval) Then
                objPhoto.Approved = True
            Else
                objPhoto.Approved = False
            End If
        Else
            objPhoto.Approved = True
        End If
        ' The file system step runs before the database insert, so a failed insert returns 0 after
        ' this step has already run.
        objFileSystemController.AddPhoto(objPhoto, objAlbum)

        '4. Insert DB
        Try
            ' A returned id of 0 or less means the row was not created.
            objPhoto.ItemId = DataProvider.Instance.AddPhoto(objPhoto)
            If objPhoto.ItemId <= 0 Then
                Return 0
            End If

            objAlbum.LastModifiedDate = DateTime.Now
            ' The first image in an album with no logo becomes its logo. Update stores the logo,
            ' then the in-memory count is raised so later checks see a non-empty album.
            If objPhoto.MediaType = MediaType.Image And objAlbum.Photos = 0 And objAlbum.Logo = "" Then
                objFileSystemController.AttachLogo(objAlbum, objPhoto, Utility.SafeToInt(FileSystemController.UPGSetting(objAlbum.ModuleId, UPGSettingKey_Int.AlbumLogoWidth.ToString)), Utility.SafeToInt(FileSystemController.UPGSetting(objAlbum.ModuleId, UPGSettingKey_Int.AlbumLogoHeight.ToString)))
                'This call update album logo and photo count
                AlbumController.Update(objFileSystemController, objAlbum)
                objAlbum.Photos += 1
            End If
            ' PostAdd handles moderator mail, resorting and social posting once the row exists.
            PostAdd(objFileSystemController, objAlbum, objPhoto, notifyModerators)
            Return objPhoto.ItemId

        Catch ex As Exception
            ' If the row was already inserted, the error is logged and the new id is still
            ' returned, because the item exists; errors before the insert return 0.
            If objPhoto.ItemId > 0 Then
                DotNetNuke.Services.Exceptions.Exceptions.LogException(ex)
                Return objPhoto.ItemId
            End If
            Return 0
        End Try
    End Function

    Public Shared Function Add(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo, ByVal strURL As String, ByVal userInfo As UserInfo, ByVal notifyModerators As Boolean) As Integer
        ' Same gate order as the file overload: license, media type, quota. There is no file to
        ' delete on rejection here.
        If Not CanAddNew Then Return -1

        Dim urlMediaType As MediaType
        urlMediaType = Utility.GetURLMediaType(strURL)

        If Not IsSupportedMedia(urlMediaType, objAlbum.ModuleId) Then
            Return -2
        End If

        If Not HaveQuotaToAdd(objAlbum.ModuleId, userInfo) Then Return -3

        Dim objPhoto As New PhotoInfo
        objPhoto.AlbumId = objAlbum.ItemId

        ' The default title is the last URL path segment without its extension; for YouTube URLs
        ' it is replaced below.
        objPhoto.Title = IO.Path.GetFileNameWithoutExtension(strURL)
        objPhoto.MediaType = urlMediaType
        objPhoto.Src = strURL

        If Utility.IsYoutubeURL(strURL) Then
            ' Expects "?v=" followed by at least 11 characters; the 11 characters after it are
            ' taken as the video id. Substring throws if fewer remain.
            Dim youtubeId As String = strURL.Substring(strURL.IndexOf("?v=") + 3, 11)

            'Retrieve youtube video information
            Dim meta As YoutubeMeta = GetYoutubeMeta(youtubeId)
            ' Metadata that cannot be read rejects the URL with the same -2 code as an unsupported
            ' type.
            If meta Is Nothing Then Return -2
            objPhoto.TnSrc = meta.Thumbnail
            objPhoto.Title = meta.Title
            objPhoto.Description = meta.Description
            objPhoto.TagString = meta.Tags

            'get HtmlContent
            Dim html As String = Utility.ReadText(HttpContext.Current.Server.MapPath(Common.Globals.ResolveUrl("~/DesktopModules/UltraMediaGallery/Texts/Youtube.txt")))
            ' The embed template file is read from disk on each add, and [YOUTUBEID] is filled in.
            html = html.Replace("[YOUTUBEID]", youtubeId)
            objPhoto.HtmlContent = html
            ' Src is cleared so that the item is shown from HtmlContent instead of a file or link.
            objPhoto.Src = ""
        End If

        objPhoto.CreatedDate = Now

        'photo require approval if album need approve
        objPhoto.CreatedByUser = userInfo.UserID
        If objAlbum.NeedApproval Then
            If AlbumController.HasPermission(objAlbum, userInfo, PermissionType.Approval) Then
                objPhoto.Approved = True
            Else
                objPhoto.Approved = False
            End If
        Else
            objPhoto.Approved = True
        End If
        objFileSystemController.AddPhoto(objPhoto, objAlbum)

        '4. Insert DB
        objPhoto.ItemId = DataProvider.Instance.AddPhoto(objPhoto)

        ' A second write through QuickUpdate runs only when there is a description; it updates the
        ' row and, if TagChanged is set, the tags.
        If objPhoto.ItemId <= 0 Then
            Return 0
        Else
            If objPhoto.Description <> "" Then QuickUpdate(objPhoto)
            PostAdd(objFileSystemController, objAlbum, objPhoto, notifyModerators)
            Return objPhoto.ItemId
        End If
    End Function

    Public Shared Function Add(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo, ByVal strTitle As String, ByVal strHtmlCode As String, ByVal type As MediaType, ByVal userInfo As UserInfo, ByVal notifyModerators As Boolean) As Integer
        ' The HTML overload also rejects empty embed code with -2, the same code as an unsupported
        ' type.
        If Not CanAddNew Then Return -1

        If Not IsSupportedMedia(type, objAlbum.ModuleId) Then
            Return -2
        ElseIf strHtmlCode = "" Then
            Return -2
        End If

        If Not HaveQuotaToAdd(objAlbum.ModuleId, userInfo) Then
            Return -3
        End If
        Dim objPhoto As New PhotoInfo
        objPhoto.AlbumId = objAlbum.ItemId

        ' Matching runs on a lower-cased copy, but the id is cut from the original string, which
        ' keeps the id's letter case. ToLower keeps the length, so the positions match.
        Dim strTemp As String = strHtmlCode.ToLower
        Dim youtubeVideoId As String = ""
        ' For an object embed the 11 characters after "/v/" are the id. IndexOf > 0 requires the
        ' marker to appear somewhere after the first character.
        If strTemp.StartsWith("<object") And strTemp.EndsWith("</object>") And strTemp.IndexOf(".youtube.") > 0 And strTemp.IndexOf("/v/") > 0 Then
            youtubeVideoId = strHtmlCode.Substring(strTemp.IndexOf("/v/") + 3, 11)
        ElseIf strTemp.StartsWith("<iframe") And strTemp.EndsWith("</iframe>") And strTemp.IndexOf(".youtube.") > 0 And strTemp.IndexOf("/embed/") > 0 Then
            youtubeVideoId = strHtmlCode.Substring(strTemp.IndexOf("/embed/") + 7, 11)

        End If

        If youtubeVideoId <> "" Then
            Dim meta As YoutubeMeta = GetYoutubeMeta(youtubeVideoId)
            ' A detected YouTube embed whose metadata cannot be read is rejected rather than
            ' stored under a generic title.
            If meta Is Nothing Then Return -2

            objPhoto.TnSrc = meta.Thumbnail
            objPhoto.Title = meta.Title
            objPhoto.Description = meta.Description
            objPhoto.TagString = meta.Tags
            ' Detected YouTube embeds are always stored as video, whatever type the caller passed.
            objPhoto.MediaType = MediaType.Video

        Else
            '1. Set basic info
            objPhoto.MediaType = type
            If strTitle = "" Then
                ' Embed code that is not YouTube and comes without a title gets a fixed
                ' placeholder title.
                objPhoto.Title = "Unknown format"
            Else
                objPhoto.Title = strTitle
            End If
        End If

        ' The caller's original embed code is stored unchanged in both branches.
        objPhoto.HtmlContent = strHtmlCode
        objPhoto.Src = ""
        objPhoto.CreatedDate = Now

        'photo require approval if album need approve
        objPhoto.CreatedByUser = userInfo.UserID
        If objAlbum.NeedApproval Then
            If AlbumController.HasPermission(objAlbum, userInfo, PermissionType.Approval) Then
                objPhoto.Approved = True
            Else
                objPhoto.Approved = False
            End If
        Else
            objPhoto.Approved = True
        End If
        objFileSystemController.AddPhoto(objPhoto, objAlbum)

        '4. Insert DB
        objPhoto.ItemId = DataProvider.Instance.AddPhoto(objPhoto)

        ' AlbumChanged runs here and again inside PostAdd.
        If objPhoto.ItemId <= 0 Then
            Return 0
        Else
            If objPhoto.Description <> "" Then QuickUpdate(objPhoto)
            AlbumController.AlbumChanged(objAlbum)
            PostAdd(objFileSystemController, objAlbum, objPhoto, notifyModerators)
            Return objPhoto.ItemId
        End If
    End Function

    ''' <summary>
    ''' Get youtube video information: thumbnail, title, description and tags
    ''' </summary>
    ''' <param name="strYoutubeId">Youtube id - Ex: Pc2XwvkV_j4 is the id of http://www.youtube.com/watch?v=Pc2XwvkV_j4 </param>
    ''' <returns>YoutubeMeta object contains: thumbnail, title, description and tags information of the video</returns>
    ''' <remarks>This function did not work well with new youtube format.</remarks>
    Private Shared Function GetYoutubeMeta(ByVal strYoutubeId As String) As YoutubeMeta
        ' Any error at any step, whether network, a missing head end or a missing quote, becomes
        ' Nothing, which the add methods turn into -2.
        Try
            Dim meta As New YoutubeMeta
            ' Downloads the public watch page and reads the whole response as text.
            Dim responseStream As Stream = Utility.GetUrlStream("http://www.youtube.com/watch?v=" & strYoutubeId)

            Dim reader As New StreamReader(responseStream)
            Dim html As String = reader.ReadToEnd

            ' Only the head section is searched; a page without "</head>" throws here and the
            ' method returns Nothing.
            html = html.Substring(0, html.IndexOf("</head>"))

            '<meta name="title" content="Photoshop stilllife with Apple Pro 17
            Dim tag As String = "<meta name=""title"" content="""
            ' Each value is the text between the end of the tag prefix and the next double quote.
            Dim title As String = html.Substring(html.IndexOf(tag) + tag.Length)
            title = title.Substring(0, title.IndexOf(""""))


            '<meta name="description" content="for more informations visit www.apple.com"
            tag = "<meta name=""description"" content="""
            Dim description As String = html.Substring(html.IndexOf(tag) + tag.Length)
            description = description.Substring(0, description.IndexOf(""""))

            '<meta name="keywords" content="Photoshop, stilllife, apple, photography, ipod
            tag = "<meta name=""keywords"" content="""
            Dim keywords As String = html.Substring(html.IndexOf(tag) + tag.Length)
            keywords = keywords.Substring(0, keywords.IndexOf(""""))

            '<meta property="og:image" content="http://i3.ytimg.com/vi/z-BGtUPXw90/default.jpg" />
            tag = "<meta property=""og:image"" content="""
            Dim tnSrc As String = html.Substring(html.IndexOf(tag) + tag.Length)
            tnSrc = tnSrc.Substring(0, tnSrc.IndexOf(""""))

            ' The thumbnail is the absolute image URL from the page and is stored as TnSrc without
            ' downloading it.
            meta.Thumbnail = tnSrc
            meta.Title = title
            meta.Description = description
            meta.Tags = keywords

            Return meta
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Sub PostAdd(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo, ByVal objPhoto As PhotoInfo, ByVal notifyModerators As Boolean)
        ' The album is marked as changed before anything else, for every kind of add.
        AlbumController.AlbumChanged(objAlbum)
        ' Moderators are mailed about one photo, only when the caller asked for it and the item
        ' still needs approval.
        If notifyModerators And (Not objPhoto.Approved) Then NotifyAlbumModerators(objAlbum.ItemId, 1)
        Dim strSortFirst As String = ""
        Dim strSortSecond As String = ""
        Dim strSortThird As String = ""
        Dim strSortOrder As String = ""
        ' Sorting settings are read with their defaults: CreatedDate, Disabled, Disabled,
        ' Descending.
        InitSortingFields(objAlbum.ModuleId, strSortFirst, strSortSecond, strSortThird, strSortOrder)
        ' The default order, newest first by CreatedDate, needs no resort. Any ascending order, or
        ' any first field other than CreatedDate, resorts the whole album; "Ascending" or a first
        ' field of "Title" would both resort.
        If (strSortOrder.ToLower.StartsWith("asc")) Or (strSortFirst.ToLower <> "createddate") Then
            ResortAlbum(objAlbum.ItemId, objAlbum.ModuleId)
        End If

        'Notify Active Social Integration
        NotifyIntegratedModules(objFileSystemController, objPhoto)
    End Sub

    ''' <summary>
    ''' compare Image width and height to album maxPhotoHeight, maxPhotoWidth
    ''' </summary>
    ''' <param name="objAlbumInfo">album information with MaxPhotoHeight, MaxPhotoWidth property</param>
    ''' <param name="strFile">fullpath of photo</param>
    ''' <returns>False: don't have to resize</returns>
    Private Shared Function NeedResizing(ByVal objAlbumInfo As AlbumInfo, ByVal strFile As String) As Boolean
        ' Only the pixel size matters here; the image is opened, measured and disposed at once.
        Dim w, h As Integer
        Try
            ' Backslashes are turned into forward slashes before the file is loaded.
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(strFile.Replace("\", "/"))
            w = img.Width
            h = img.Height
            img.Dispose()
        Catch ex As Exception
            ' A file that cannot be read as an image is treated as not needing a resize, so no
            ' download record is made.
            Return False
        End Try

        ' Exceeding either limit is enough: 3000x2000 against a 1024x768 maximum returns True, and
        ' so does 800x900.
        If (w > objAlbumInfo.MaxPhotoWidth) Or (h > objAlbumInfo.MaxPhotoHeight) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Legacy function, always notifies moderators
    ''' </summary>
    Public Shared Function Add(ByVal objFileSystemController As FileSystemController, ByVal objAlbum As AlbumInfo, ByVal [file] As FileInfo, ByVal userInfo As UserInfo) As Integer
        ' Forwards with notifyModerators set to True.
        Return PhotoController.Add(objFileSystemController, objAlbum, [file], userInfo, True)
    End Function

    Public Shared Sub Update(ByVal objFileSystemController As FileSystemController, ByVal objPhoto As PhotoInfo)
        ' Calls NofityChange before the database update, as Approve does.
        objFileSystemController.NofityChange()
        QuickUpdate(objPhoto)
    End Sub

    Public Shared Sub UpdateGPS(ByVal objPhoto As PhotoInfo)
        ' Writes only the GPS fields, through a provider method of its own.
        DataProvider.Instance.UpdatePhotoGPS(objPhoto)
    End Sub

    Public Shared Sub QuickUpdate(ByVal objPhoto As PhotoInfo)
        ' The full row is written first; the tags are then synced for the current user only when
        ' TagChanged is set.
        DataProvider.Instance.UpdatePhoto(objPhoto)
        If objPhoto.TagChanged Then
            Dim userId As Integer = UserController.GetCurrentUserInfo.UserID
            ' Tags are recorded under the user making the request, not the photo's creator.
            TagController.EnsureTag(objPhoto.ItemId, userId, objPhoto.TagString)
        End If
    End Sub

    Public Shared Function Delete(ByVal objFileSystemController As FileSystemController, ByVal itemId As Integer) As Boolean
        ' Expects a photo with this id; Delete is then called with whatever Get returns.
        Dim objPhoto As PhotoInfo = [Get](itemId)
        Return Delete(objFileSystemController, objPhoto)
    End Function

    Public Shared Function Delete(ByVal objFileSystemController As FileSystemController, ByVal objPhoto As PhotoInfo) As Boolean
        ' The album is loaded and marked as changed before the photo's files and row are removed.
        AlbumController.AlbumChanged(AlbumController.Get(objPhoto.AlbumId))
        ' Files go first and the database row second; the method returns True without checking
        ' either step.
        objFileSystemController.DeletePhoto(objPhoto)
        DataProvider.Instance.DeletePhoto(objPhoto.ItemId)
        Return True
    End Function

    Public Shared Function TransferPhoto(ByVal objFileSystemController As FileSystemController, ByVal objPhoto As PhotoInfo, ByVal objNewAlbumInfo As AlbumInfo) As Boolean
        ' Both the old and the new album are marked as changed; in this method the move itself is
        ' a database update of the photo's album id.
        AlbumController.AlbumChanged(AlbumController.Get(objPhoto.AlbumId))
        AlbumController.AlbumChanged(objNewAlbumInfo)
        DataProvider.Instance.TransferPhoto(objPhoto.ItemId, objNewAlbumInfo.ItemId)

        Return True
    End Function

    Public Shared Sub Rotate(ByVal objFileSystemController As FileSystemController, ByVal objPhoto As PhotoInfo, ByVal objAlbum As AlbumInfo, ByVal type As System.Drawing.RotateFlipType)
        ' Rotate may be called without an album; it is then loaded from the photo's AlbumId.
        If objAlbum Is Nothing Then
            objAlbum = AlbumController.Get(objPhoto.AlbumId)
        End If

        ' The file is rotated first, then Update records the change and saves the photo row.
        objFileSystemController.RotatePhoto(objPhoto, objAlbum, type)
        Update(objFileSystemController, objPhoto)
    End Sub

    Public Shared Sub Approve(ByVal objFileSystemController As FileSystemController, ByVal itemId As Integer)
        ' Approval only sets the database flag by id; PhotoInfo is not loaded or changed.
        objFileSystemController.NofityChange()
        DataProvider.Instance.ApprovePhoto(itemId)
    End Sub

    ''' <summary>
    ''' Read photo taken date from Exif data
    ''' </summary>
    Private Shared Sub ReadBasicExif(ByVal strFileName As String, ByRef objPhotoInfo As PhotoInfo)
        ' A file whose metadata cannot be read leaves the photo's taken date and GPS values
        ' unchanged.
        Dim reader As New ExifReader()
        Try
            reader.Read(strFileName)
        Catch ex As Exception
            Return
        End Try

        Dim takenDate, originalDate, digitizedDate As DateTime
        Dim coordinate As String = ""
        Dim coordinateRef As String = ""
        Dim longitude As String = ""
        Dim longitudeRef As String = ""

        ' Scans every metadata entry once; a later entry with the same name overwrites an earlier
        ' one.
        For i As Integer = 0 To reader.ExifMetadata.Count - 1
            Dim info As ExifReader.ExifMetadataInfo = CType(reader.ExifMetadata.Item(i), ExifReader.ExifMetadataInfo)
            If info.Name = "Date/Time" Then
                takenDate = ParseExifDateFormat(info.Value)
            ElseIf info.Name = "Date/Time Original" Then
                originalDate = ParseExifDateFormat(info.Value)
            ElseIf info.Name = "Date/Time Digitized" Then
                digitizedDate = ParseExifDateFormat(info.Value)
            Else
                ' Spaces are removed before matching, so "GPS Latitude" and "GPSLatitude" both
                ' match.
                Select Case info.Name.Replace(" ", "")
                    Case "GPSLatitudeRef"
                        coordinateRef = info.Value
                    Case "GPSLatitude"
                        coordinate = info.Value
                    Case "GPSLongitudeRef"
                        longitudeRef = info.Value
                    Case "GPSLongitude"
                        longitude = info.Value
                End Select
            End If
        Next

        ' Priority is digitized time, then original time, then plain Date/Time. A failed parse
        ' gives DateTime.MinValue, which counts as absent; if all three are missing, TakenDate is
        ' MinValue.
        If digitizedDate <> DateTime.MinValue Then
            objPhotoInfo.TakenDate = digitizedDate
        ElseIf originalDate <> DateTime.MinValue Then
            objPhotoInfo.TakenDate = originalDate
        Else
            objPhotoInfo.TakenDate = takenDate
        End If

        'GPS Coordinate
        If coordinate <> Nothing Then
            objPhotoInfo.GPSLatitude = ParseCoordinate(coordinate)
            ' In VB a string compared with Nothing is treated as empty, so empty values are
            ' skipped. A reference of "S" or "W" makes the decimal value negative.
            If coordinateRef = "S" Then objPhotoInfo.GPSLatitude *= -1
        End If
        If longitude <> Nothing Then
            objPhotoInfo.GPSLongitude = ParseCoordinate(longitude)
            If longitudeRef = "W" Then objPhotoInfo.GPSLongitude *= -1
        End If
    End Sub


    Private Shared Function ParseCoordinate(ByVal Coordinate As String) As Decimal
        Dim value() As String

        ' A value that is already a plain number is used as is.
        If IsNumeric(Coordinate) Then
            Return Decimal.Parse(Coordinate)
        End If

        Dim sb As New System.Text.StringBuilder
        ' Each character other than a digit or dot becomes "|", so degrees, minutes and seconds
        ' become fields of a split.
        Dim coordinateChars() As Char = Coordinate.Trim.ToCharArray

        For i As Integer = 0 To coordinateChars.Length - 1
            If coordinateChars(i) >= "0" And coordinateChars(i) <= "9" Or coordinateChars(i) = "." Then
                sb.Append(coordinateChars(i))
            Else
                sb.Append("|")
            End If
        Next

        ' "51,30,26.5" becomes "51|30|26.5" and gives 51 + 30/60 + 26.5/3600, about 51.50736. At
        ' least two fields must come out, or value(1) is out of range.
        value = sb.ToString.Split(CChar("|"))

        'the number of degrees
        Dim dblCoordinate As Decimal = Utility.SafeToInt(value(0))

        'the number of minutes
        dblCoordinate += Utility.SafeToDecimal(value(1)) / 60

        'the number of seconds
        If value.Length > 2 Then
            ' Seconds are optional; two fields give degrees plus minutes only.
            dblCoordinate += Utility.SafeToDecimal(value(2)) / 3600
        End If

        Return dblCoordinate
    End Function
    ''' <summary>
    ''' Parse the Exif date format into VB.NET date format
    ''' </summary>
    ''' <param name="strDateTime">The string value of this metadata date</param>
    Private Shared Function ParseExifDateFormat(ByVal strDateTime As String) As DateTime
        ' Format "YYYY:MM:DD hh:mm:ss" becomes "YYYY-MM-DD hh:mm:ss" before DateTime.Parse. The
        ' space-separated time part must be present.
        Try
            Dim values() As String = strDateTime.Split(CChar(" "))
            values(0) = values(0).Replace(":", "-")
            Return DateTime.Parse(values(0) & " " & values(1))
        Catch ex As Exception
            ' Nothing for a DateTime is DateTime.MinValue, the value ReadBasicExif treats as "no
            ' date".
            Return Nothing
        End Try
    End Function

    Public Shared Sub NotifyAlbumModerators(ByVal albumId As Integer, ByVal numberOfPhotos As Integer)
        Dim objPortalSettings As DotNetNuke.Entities.Portals.PortalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings()

        Dim moderatorsEmail As String = ""
        ' ModerationRoles is a comma-separated list of role names; empty entries are skipped.
        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(albumId)
        If objAlbumInfo.ModerationRoles <> "" Then
            Dim moderatorsRoles() As String = objAlbumInfo.ModerationRoles.Split(","c)
            For i As Integer = 0 To moderatorsRoles.Length - 1
                If moderatorsRoles(i) <> "" Then
                    ' Each member of each role is added in turn, so a user in two roles appears
                    ' twice in the recipient list.
                    Dim moderators As ArrayList = New RoleController().GetUsersByRoleName(objAlbumInfo.PortalId, moderatorsRoles(i))
                    For j As Integer = 0 To moderators.Count - 1
                        Dim user As UserInfo = CType(moderators(j), UserInfo)
                        If moderatorsEmail = "" Then
                            moderatorsEmail = user.Email
                        Else
                            moderatorsEmail = moderatorsEmail & "," & user.Email
                        End If
                    Next
                End If
            Next
        End If

        'ignore if there is no moderator
        If moderatorsEmail = "" Then Return

        ' The first line of the template is the subject and the rest is the body; the +2 skips the
        ' CR LF pair. A template without a line break throws here.
        Dim msgContent As String = Utility.ReadText(HttpContext.Current.Server.MapPath(Common.Globals.ResolveUrl("~/DesktopModules/UltraMediaGallery/Texts/NotifyModerators.txt")))
        Dim subject As String = msgContent.Substring(0, msgContent.IndexOf(ControlChars.NewLine))
        Dim body As String = msgContent.Substring(msgContent.IndexOf(ControlChars.NewLine) + 2)
        ' [PORTALNAME], [POSTDATE] and [COUNT] are replaced in both subject and body; [COUNT] is
        ' numberOfPhotos.
        If subject.IndexOf("[PORTALNAME]") >= 0 Then subject = subject.Replace("[PORTALNAME]", objPortalSettings.PortalName)
        If subject.IndexOf("[POSTDATE]") >= 0 Then subject = subject.Replace("[POSTDATE]", Now.ToShortDateString)
        If body.IndexOf("[PORTALNAME]") >= 0 Then body = body.Replace("[PORTALNAME]", objPortalSettings.PortalName)
        If body.IndexOf("[POSTDATE]") >= 0 Then body = body.Replace("[POSTDATE]", Now.ToShortDateString)
        If subject.IndexOf("[COUNT]") >= 0 Then subject = subject.Replace("[COUNT]", numberOfPhotos.ToString)
        If body.IndexOf("[COUNT]") >= 0 Then body = body.Replace("[COUNT]", numberOfPhotos.ToString)

        If body.IndexOf("[APPROVALLINK]") >= 0 Then
            ' The approval link points at the module's tab, with mid and Ctl=Approve passed as one
            ' extra URL segment.
            Dim objModuleInfo As ModuleInfo = New DotNetNuke.Entities.Modules.ModuleController().GetModule(objAlbumInfo.ModuleId, -1, False)
            Dim tabId As Integer = objModuleInfo.TabID
            Dim link As String = Common.Globals.NavigateURL(tabId, "", New String() {"mid=" & objAlbumInfo.ModuleId.ToString & "&Ctl=Approve"})
            body = body.Replace("[APPROVALLINK]", link)
        End If

        ' Sent from the portal's email address to the comma-joined list as an HTML message.
        DotNetNuke.Services.Mail.Mail.SendMail(objPortalSettings.Email, moderatorsEmail, "", subject, body, "", "Html", "", "", "", "")
    End Sub

    Public Shared Sub ResortAlbum(ByVal albumId As Integer, ByVal moduleId As Integer)
        ' An album id of 0 or less is ignored.
        If albumId <= 0 Then Return

        'reorder the sort order, photo that deleted will be ignored
        Dim objPortalSettings As DotNetNuke.Entities.Portals.PortalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings()
        Dim homeDirectory As String = objPortalSettings.HomeDirectoryMapPath
        Dim portalId As Integer = objPortalSettings.PortalId
        Dim strSortFirst As String = ""
        Dim strSortSecond As String = ""
        Dim strSortThird As String = ""
        Dim strSortOrder As String = ""
        InitSortingFields(moduleId, strSortFirst, strSortSecond, strSortThird, strSortOrder)

        ' Loads the album's photos with PhotoStatus value 2 from the two-argument List overload.
        Dim photoList As ArrayList = List(albumId, False)
        Dim objComparer As New PhotoSortOrderComparer()
        ' The comparer sorts descending when the order setting starts with "desc".
        objComparer.Init(strSortFirst, strSortSecond, strSortThird, strSortOrder.ToLower.StartsWith("desc"))

        'sort photo list by SortFirst, Second and Third
        photoList.Sort(objComparer)

        'Get the freed sort orders
        Dim freedOrders As New ArrayList
        ' The existing SortOrder values are collected and reused, so the set of numbers stays the
        ' same and only who holds them changes.
        For i As Integer = 0 To photoList.Count - 1
            Dim objPhotoInfo As PhotoInfo = CType(photoList(i), PhotoInfo)
            freedOrders.Add(objPhotoInfo.SortOrder)
        Next
        freedOrders.Sort(New NumericComparer)
        ' Numeric sort, then reverse, gives largest first. With orders {3, 7, 9} and sorted photos
        ' A, B, C, A gets 9, B gets 7 and C gets 3.
        freedOrders.Reverse()

        'Asign new sort order for all album
        For i As Integer = 0 To photoList.Count - 1
            ' Each photo gets one database write through QuickUpdate.
            Dim objPhotoInfo As PhotoInfo = CType(photoList(i), PhotoInfo)
            objPhotoInfo.SortOrder = CInt(freedOrders(i))
            QuickUpdate(objPhotoInfo)
        Next
    End Sub

    Private Shared Sub InitSortingFields(ByVal moduleId As Integer, ByRef strFirst As String, ByRef strSecond As String, ByRef strThird As String, ByRef strSortOrder As String)
        ' Each key read here falls back to its own default when missing from the module settings.
        Dim moduleSettings As Hashtable = (New ModuleController).GetModuleSettings(moduleId)
        If moduleSettings.Contains(UPGSettingKey_String.FirstSortingField.ToString) Then
            strFirst = CStr(moduleSettings(UPGSettingKey_String.FirstSortingField.ToString))
        Else
            strFirst = "CreatedDate"
        End If
        If moduleSettings.Contains(UPGSettingKey_String.SecondSortingField.ToString) Then
            strSecond = CStr(moduleSettings(UPGSettingKey_String.SecondSortingField.ToString))
        Else
            strSecond = "Disabled"
        End If
        If moduleSettings.Contains(UPGSettingKey_String.ThirdSortingField.ToString) Then
            strThird = CStr(moduleSettings(UPGSettingKey_String.ThirdSortingField.ToString))
        Else
            strThird = "Disabled"
        End If
        If moduleSettings.Contains(UPGSettingKey_String.SortOrder.ToString) Then
            strSortOrder = CStr(moduleSettings(UPGSettingKey_String.SortOrder.ToString))
        Else
            strSortOrder = "Descending"
        End If
    End Sub

    Public Shared Function IsUserPurchased(ByVal photoId As Integer, ByVal userId As Integer) As Boolean
        ' Whether the user bought this photo is decided entirely by the data provider.
        Return DataProvider.Instance.IsUserPurchased(photoId, userId)
    End Function

    Public Shared Function ListPurchasedItems(ByVal userId As Integer) As ArrayList
        ' Rows map onto PurchasedItemInfo rather than PhotoInfo.
        Return CBO.FillCollection(DataProvider.Instance.ListPurchasedItems(userId), GetType(PurchasedItemInfo))
    End Function

    Public Shared ReadOnly Property TRIAL_MAXITEMS() As Integer
        Get
            ' Fixed item limit used by CanAddNew when the product is not activated.
            Return 3
        End Get
    End Property

    Public Shared ReadOnly Property CanAddNew() As Boolean
        Get
            Dim dr As IDataReader
            ' An activated license allows adding with no count check.
            If License.GetActivationStatus(License.UMG).Activated Then Return True
            ' Requests whose server name is localhost are also let through.
            If HttpContext.Current.Request.ServerVariables("SERVER_NAME").ToLower = "localhost" Then
                Return True
            End If

            'check the total photo
            dr = DotNetNuke.Data.DataProvider.Instance.ExecuteSQL("SELECT COUNT(ItemId) FROM {databaseOwner}{objectQualifier}Renteren_upg_photo")
            dr.Read()
            Dim totalItems As Integer = CInt(dr(0))
            dr.Close()

            ' With 2 rows adding is still allowed; with 3 or more every add overload returns -1.
            If totalItems >= TRIAL_MAXITEMS Then
                Return False  'not allow add new photo
            End If
            Return True
        End Get
    End Property

    Public Shared Function ListTopX(ByVal moduleId As Integer, ByVal x As Integer) As ArrayList
        ' The module id and the item count x are passed to the provider, which picks the rows.
        Return CBO.FillCollection(DataProvider.Instance().ListTopX(moduleId, x), GetType(PhotoInfo))
    End Function

    Public Shared Function AddVideoToUVG(ByVal objFileSystemController As FileSystemController, ByVal userInfo As UserInfo, ByRef objPhotoInfo As PhotoInfo, ByVal objAlbum As AlbumInfo, ByVal strPath As String) As Boolean
        Try
            ' The video gallery assembly is loaded by name at run time, so there is no
            ' compile-time reference; if it is missing, Load throws and the method returns False.
            Dim uvgAssm As System.Reflection.Assembly = System.Reflection.Assembly.Load("RenteRen.UltraVideoGallery")
            Dim objVideoInfo As Object = Nothing
            Dim objVideoController As Object = Nothing
            objVideoInfo = uvgAssm.CreateInstance("RenteRen.UltraVideoGallery.VideoInfo")
            objVideoController = uvgAssm.CreateInstance("RenteRen.UltraVideoGallery.VideoController")

            Dim objInfoType As Type = objVideoInfo.GetType
            Dim controllerType As Type = objVideoController.GetType

            ' Only the title is set on the video record before it is added.
            objInfoType.GetProperty("Title").SetValue(objVideoInfo, Path.GetFileNameWithoutExtension(objPhotoInfo.Title), Nothing)
            Dim fileName As String = Path.GetFileName(strPath)
            ' The video folder comes from the controller's GetVideoFolder, which may be public or
            ' non-public.
            Dim strFolder As String = CStr(controllerType.InvokeMember("GetVideoFolder", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public, Nothing, objVideoController, Nothing))

            'move video file to UVG folder
            File.Move(strPath, HttpContext.Current.Server.MapPath(strFolder) & "\" & fileName)

            'insert to db
            Dim arg(1) As Object
            ' The upload has already been moved into the video folder at this point, so any later
            ' failure leaves it there rather than in the album folder.
            arg(0) = objVideoInfo
            arg(1) = fileName
            ' A negative result from the reflected Add means the video gallery refused the video.
            Dim result As Integer = CInt(controllerType.InvokeMember("Add", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public, Nothing, objVideoController, arg))
            If result < 0 Then
                'fail to add video to UVG
                Return False
            End If

            'copy video file and thumbnail file to UPG folder
            Dim tnSrc As String = CStr(objInfoType.GetProperty("SafeThumbnail").GetValue(objVideoInfo, Nothing))
            ' The H.264 path is preferred; the plain video path is the fallback when it is empty.
            Dim src As String = CStr(objInfoType.GetProperty("H264VideoPath").GetValue(objVideoInfo, Nothing))
            If src = "" Then
                src = CStr(objInfoType.GetProperty("VideoPath").GetValue(objVideoInfo, Nothing))
            End If

            Dim videoFile As String = objFileSystemController.PortalRoot & objAlbum.ServerPath & "\" & Path.GetFileName(src)
            ' The thumbnail goes into the album's "thumbs" subfolder and the video into the album
            ' folder; File.Copy throws if either target already exists.
            Dim thumbnailFile As String = objFileSystemController.PortalRoot & objAlbum.ServerPath & "\thumbs\" & Path.GetFileName(tnSrc)
            File.Copy(HttpContext.Current.Server.MapPath(tnSrc), thumbnailFile)
            File.Copy(HttpContext.Current.Server.MapPath(src), videoFile)

            ' Only file names are stored, relative to the album folder, matching how Src is set
            ' for ordinary uploads.
            objPhotoInfo.TnSrc = Path.GetFileName(thumbnailFile)
            objPhotoInfo.Src = Path.GetFileName(videoFile)

            Return True
        Catch ex As Exception
            ' Every failure, including reflection, file and path errors, is reported as False,
            ' which Add turns into -2.
            Return False
        End Try

    End Function

#Region "Notify Integrated Modules"

    Public Shared Sub NotifyIntegratedModules(ByVal objFileSystemController As FileSystemController, ByVal objPhotoInfo As PhotoInfo)
        Try
            ' Social posting runs only when the integration setting is exactly "True".
            If FileSystemController.UPGSetting(objFileSystemController.ModuleId, UPGSettingKey_Boolean.ActiveSocialIntegration.ToString) = "True" Then
                Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

                'Dont notify Active Social Social module if its not installed
                If GetActiveSocialStatus(objAlbumInfo.PortalId) < 1 Then Exit Sub

                ' The link carries the album and photo ids as query values on the current page.
                Dim url As String = Common.Globals.NavigateURL(-1, "", "AlbumId=" & objAlbumInfo.ItemId.ToString & "&PhotoId=" & objPhotoInfo.ItemId.ToString)

                Dim body As String
                Dim title As String = objPhotoInfo.Title
                body = objPhotoInfo.Description
                ' A photo without a description is posted with its title as the body.
                If body = "" Then body = title

                Dim FileControl As Object = Nothing
                Dim assm As Reflection.Assembly = Reflection.Assembly.Load("Active.Modules.Social")
                Dim objJournal As Object = Nothing
                objJournal = assm.CreateInstance("Active.Modules.Social.API.Journal")
                Dim objJournalType As Type = objJournal.GetType
                ' An instance of the security options enum is created only to get its Type for
                ' Enum.Parse below.
                Dim objEnumType As Type = assm.CreateInstance("Active.Modules.Social.JournalEntrySecurityOptions").GetType
                Dim SecurityOption As String = Utility.GetUMGDefault("JournalSecurity")
                If SecurityOption = "" Then
                    'Default to public post
                    SecurityOption = "2"
                End If

                'Post attachment to file if file is posted as attachment
                If System.Web.HttpContext.Current.Request.Files.Count > 0 Then
                    ' When the request carries uploaded files, the one whose name, after a dot,
                    ' ends Src is posted as a photo attachment, and the method stops there.
                    For i As Integer = 0 To HttpContext.Current.Request.Files.Count - 1
                        Dim myFile As HttpPostedFile = HttpContext.Current.Request.Files(i)
                        If objPhotoInfo.Src.EndsWith("." & IO.Path.GetFileName(myFile.FileName)) Then
                            Dim objUserController As Object = assm.CreateInstance("Active.Modules.Social.UserController")
                            Dim userType As Type = objUserController.GetType
                            Dim paramUser(1) As Object
                            paramUser(0) = objAlbumInfo.PortalId
                            paramUser(1) = objPhotoInfo.CreatedByUser
                            ' The social module's own user object for the creator is looked up,
                            ' because the attachment call takes it alongside the user id.
                            Dim user As Object = userType.InvokeMember("GetUser", Reflection.BindingFlags.InvokeMethod, Nothing, objUserController, paramUser)

                            'Post file as a standard attachment
                            Dim param(6) As Object
                            param(0) = myFile
                            param(1) = objPhotoInfo.Title
                            param(2) = objAlbumInfo.PortalId
                            param(3) = user 'created by
                            param(4) = objPhotoInfo.CreatedByUser 'user id
                            param(5) = 0
                            param(6) = "JDES"
                            Dim item As String = CStr(objJournalType.InvokeMember("AddPhoto", Reflection.BindingFlags.InvokeMethod, Nothing, objJournal, param))
                            Exit Sub
                        End If
                    Next i
                End If


                ' The profile item call takes eight arguments: API key, user id, URL, title, the
                ' body twice, a security option and an empty string.
                Dim param2(7) As Object
                ' The API key setting must be in GUID format; otherwise the constructor throws and
                ' the post is dropped.
                param2(0) = New Guid(FileSystemController.UPGSetting(objFileSystemController.ModuleId, UPGSettingKey_String.ActiveSocialAPIKey.ToString))
                param2(1) = objPhotoInfo.CreatedByUser
                param2(2) = url
                param2(3) = title
                param2(4) = body
                param2(5) = body
                param2(7) = String.Empty
                ' SecurityOption is parsed into the module's enum; Enum.Parse accepts a member
                ' name or a numeric string.
                param2(6) = [Enum].Parse(objEnumType, SecurityOption)
                objJournalType.InvokeMember("AddProfileItem", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, objJournal, param2)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns -1 when the social module's DLL is missing from bin, 0 when it is installed but not
    ''' placed on a live page, and 1 otherwise.
    ''' </summary>
    Public Shared Function GetActiveSocialStatus(ByVal PortalId As Integer) As Integer
        If IO.File.Exists(HttpContext.Current.Server.MapPath("~/bin/active.modules.social.dll")) Then
            Dim objModules As New Entities.Modules.ModuleController
            Dim objTabs As New Entities.Tabs.TabController
            For Each objModule As Entities.Modules.ModuleInfo In objModules.GetModules(PortalId)
                ' Counts a module only when its name contains the social module's name, it is not
                ' deleted, and its tab exists and is not deleted.
                If objModule.ModuleName.Contains("Active Social") And Not objModule.IsDeleted Then
                    Dim objTab As Entities.Tabs.TabInfo = objTabs.GetTab(objModule.TabID, PortalId, False)
                    If objTab IsNot Nothing Then
                        If Not objTab.IsDeleted Then
                            Return 1
                        End If
                    End If
                End If
            Next
            Return 0
        Else
            Return -1
        End If
    End Function

#End Region

End Class
