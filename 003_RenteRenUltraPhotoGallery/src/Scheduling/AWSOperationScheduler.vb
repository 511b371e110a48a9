' Scheduled task that moves album and media files from portal folders to an Amazon S3 bucket and
' rewrites their records to point at the new URLs. DoWork reads the host settings and skips the
' run if the last start, kept in a text file, was under 15 minutes ago. Otherwise it builds a
' batch with GetUploadItems and starts UploadUMGItem for every item on the thread pool through an
' asynchronous delegate. Each upload resolves its portal through GetPortalInfo, sends each needed
' file with UploadFile, and saves the record only when every needed file got a URL; only after
' that are the local copies deleted. The parallel uploads share the query object, the log, the
' portal list and the last fetched album, and the album is guarded by a lock.
#Region " Namespaces "

Imports System
Imports System.Collections
Imports System.IO
Imports System.Web

Imports RenteRen.UltraPhotoGallery.Scheduling

#End Region

Namespace Scheduling

    Public Class AWSOperationScheduler
        Inherits DotNetNuke.Services.Scheduling.SchedulerClient

#Region "Private Members"

        Dim batchQuantity As Integer
        Dim accessKeyId As String
        Dim secretAccessKey As String
        Dim bucket As String
        ''' <summary>
        ''' Read by UploadFile; when True, the portal home prefix is stripped from the object keys.
        ''' </summary>
        Dim shortUrl As Boolean
        ''' <summary>
        ''' Built lazily by GetQuery from the credential fields, so DoWork must fill those before
        ''' any upload starts.
        ''' </summary>
        Dim query As Affirma.ThreeSharp.Query.ThreeSharpQuery
        Dim logHandler As EventLog
        Dim uploadDelegate As UploadItemDelegate

#End Region

#Region "Inner Classes"

        ''' <summary>
        ''' Lets DoWork start UploadUMGItem with BeginInvoke and collect its outcome with EndInvoke.
        ''' </summary>
        Delegate Sub UploadItemDelegate(ByVal item As UploadItem)

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The scheduler supplies the history item that DoWork marks succeeded or not and writes
        ''' its notes to.
        ''' </summary>
        Public Sub New(ByVal objScheduleHistoryItem As DotNetNuke.Services.Scheduling.ScheduleHistoryItem)

            Me.ScheduleHistoryItem = objScheduleHistoryItem

        End Sub

#End Region

#Region "Public Methods"

        ' task method
        Public Overrides Sub DoWork()

            Try

                ' Copied into fields because GetQuery and UploadFile read the fields, not the
                ' properties.
                Me.accessKeyId = Me.AWS_AccessKeyId
                Me.secretAccessKey = Me.AWS_SecretAccessKey
                Me.bucket = Me.AWS_Bucket
                Me.batchQuantity = Me.AWS_BatchQuantity
                Me.shortUrl = Me.AWS_ShortUrl

                ' validate aws information
                If Me.accessKeyId = "" Or Me.secretAccessKey = "" Or Me.bucket = "" Then
                    ' A missing key, secret or bucket ends the run as succeeded with only a note;
                    ' nothing is fetched or uploaded.
                    Me.ScheduleHistoryItem.Succeeded = True
                    Me.ScheduleHistoryItem.AddLogNote("invalid parameters")
                    Return
                End If

                ' check last operation
                Dim lastStartTime As Date = ReadLastStartTime()
                ' MinValue means the time file was missing or unparsable, so the throttle is
                ' skipped. A last start at 10:00 and a run at 10:14 gives 14 and is skipped; a run
                ' at 10:15 gives 15 and goes ahead.
                If lastStartTime <> Date.MinValue Then
                    If DateDiff(DateInterval.Minute, lastStartTime, DateTime.Now) < 15 Then
                        Me.ScheduleHistoryItem.Succeeded = True
                        Me.ScheduleHistoryItem.AddLogNote("duplicated operation within a quarter")
                        Return
                    End If
                End If

                ' cache operation information
                CacheLastStartTime()

                ' initialize log file
                Dim logFileName As String = DotNetNuke.Common.Globals.ApplicationMapPath & "/AWSOperationLog_UMG.txt"
                ' The size is checked only here, so the file is cut back only when a run starts
                ' after it has passed 1 MiB (1,048,576 bytes).
                If File.Exists(logFileName) Then
                    If New FileInfo(logFileName).Length > 1024 * 1024 Then
                        File.Delete(logFileName)
                    End If
                End If
                ' One log instance is written by all the parallel uploads.
                Me.logHandler = New EventLog(logFileName)
                Me.uploadDelegate = New UploadItemDelegate(AddressOf UploadUMGItem)

                ' prepare data
                Dim objects As ArrayList = Me.GetUploadItems()

                ' process items in parallel
                Dim results As New ArrayList
                ' Every item in the batch is started at once; the batch size is the only limit in
                ' this loop.
                For i As Integer = 0 To objects.Count - 1
                    ' Calls run on thread-pool threads and are awaited below, so an exception
                    ' thrown by an upload is observed and counted.
                    results.Add(uploadDelegate.BeginInvoke(CType(objects(i), UploadItem), Nothing, Nothing))
                Next
                ' Only exceptions that escape UploadUMGItem count here. Uploads it reports as
                ' "Failed to upload", and photo updates whose error it logs itself, return
                ' normally and are not counted.
                Dim failedCount As Integer = 0
                For Each ar As IAsyncResult In results
                    Try
                        uploadDelegate.EndInvoke(ar)
                    Catch ex As Exception
                        failedCount += 1
                        Me.logHandler.Log(ex.ToString())
                        DotNetNuke.Services.Exceptions.Exceptions.LogException(ex)
                    End Try
                Next

                ' update schedule status
                Me.ScheduleHistoryItem.Succeeded = (failedCount = 0)
                ' The count is of items attempted, not of items moved.
                Me.ScheduleHistoryItem.AddLogNote("tried to move " & objects.Count.ToString & " items to amazon s3")
                If failedCount > 0 Then
                    Me.ScheduleHistoryItem.AddLogNote(failedCount.ToString & " items failed")
                End If

            Catch ex As Exception

                ' Succeeded stays True here. The failure shows only through the log note,
                ' Errored and the DNN exception log.
                Me.ScheduleHistoryItem.Succeeded = True
                Me.ScheduleHistoryItem.AddLogNote("EXCEPTION: " & ex.Message)
                ' Reports the exception to the scheduler base, in addition to the history note.
                Me.Errored(ex)
                DotNetNuke.Services.Exceptions.Exceptions.LogException(ex)

            End Try

        End Sub

#End Region

#Region "Configs"

        Private _aws_AccessKeyId As String = ""
        Public ReadOnly Property AWS_AccessKeyId() As String
            Get
                ' An empty host setting is looked up again on every access.
                If _aws_AccessKeyId = "" Then
                    _aws_AccessKeyId = HostSettingsController.GetHostSettings("AWS_AccessKeyId_UMG")
                End If
                Return _aws_AccessKeyId
            End Get
        End Property

        Private _aws_SecretAccessKey As String = ""
        Public ReadOnly Property AWS_SecretAccessKey() As String
            Get
                If _aws_SecretAccessKey = "" Then
                    _aws_SecretAccessKey = HostSettingsController.GetHostSettings("AWS_SecretAccessKey_UMG")
                End If
                Return _aws_SecretAccessKey
            End Get
        End Property

        Private _aws_Bucket As String = ""
        Public ReadOnly Property AWS_Bucket() As String
            Get
                If _aws_Bucket = "" Then
                    _aws_Bucket = HostSettingsController.GetHostSettings("AWS_Bucket_UMG")
                End If
                Return _aws_Bucket
            End Get
        End Property

        Private _aws_BatchQuantity As Integer = -1
        Public ReadOnly Property AWS_BatchQuantity() As Integer
            Get
                ' -1 marks "not loaded". An empty setting becomes "10", so the batch defaults to
                ' 10 items.
                If _aws_BatchQuantity < 0 Then
                    Dim val As String = HostSettingsController.GetHostSettings("AWS_BatchQuantity_UMG")
                    If val = "" Then
                        val = CInt(10).ToString
                    Else
                    End If
                    _aws_BatchQuantity = Utility.SafeToInt(val)
                End If
                Return _aws_BatchQuantity
            End Get
        End Property

        Private _aws_ShortUrl As Boolean
        Private _aws_ShortUrlInited As Boolean = False
        Public ReadOnly Property AWS_ShortUrl() As Boolean
            Get
                If Not _aws_ShortUrlInited Then
                    _aws_ShortUrl = CBool(Utility.SafeToBoolean(HostSettingsController.GetHostSettings("AWS_ShortUrl_UMG")))
                End If
                Return _aws_ShortUrl
            End Get
        End Property

#End Region

#Region "Data Source"

        ' Get items to be uploaded
        Private Function GetUploadItems() As ArrayList

            ' mixing photos and albums
            Dim objects As New ArrayList
            ' Albums take priority. With a batch of 10 and 4 transferable albums, up to 6 photos
            ' are added; with 10 albums, no photos are fetched.
            Dim batchQuantity As Integer = Me.AWS_BatchQuantity
            Dim albums As ArrayList = AlbumController.ListTransferableAlbum(batchQuantity)
            For i As Integer = 0 To albums.Count - 1
                objects.Add(New UploadItem(UploadItemType.A, albums(i)))
            Next
            If objects.Count < batchQuantity Then
                Dim photos As ArrayList = PhotoController.ListTransferablePhoto(batchQuantity - objects.Count)
                For i As Integer = 0 To photos.Count - 1
                    objects.Add(New UploadItem(UploadItemType.P, photos(i)))
                Next
            End If

            Return objects

        End Function

        ''' <summary>
        ''' The portal list is fetched once per scheduler instance and then searched in order;
        ''' Nothing is returned when no portal has the id.
        ''' </summary>
        Private Function GetCachedPortalInfo(ByVal portalId As Integer) As DotNetNuke.Entities.Portals.PortalInfo

            If Me.portals Is Nothing Then
                Dim pc As New DotNetNuke.Entities.Portals.PortalController
                Me.portals = pc.GetPortals
            End If

            For i As Integer = 0 To Me.portals.Count - 1
                Dim pi As DotNetNuke.Entities.Portals.PortalInfo = CType(Me.portals(i), DotNetNuke.Entities.Portals.PortalInfo)
                If pi.PortalID = portalId Then
                    Return pi
                End If
            Next

            Return Nothing

        End Function

        Private portals As ArrayList
        ''' <summary>
        ''' Holds the last album looked up for a photo, so consecutive photos of the same album need
        ''' one fetch. The lock is needed because uploads run on several threads at once.
        ''' </summary>
        Private previousAlbum As New AlbumInfo
        Private ReadOnly previousAlbumLock As New Object
        Private Function GetPortalInfo(ByVal item As UploadItem) As DotNetNuke.Entities.Portals.PortalInfo

            If item.ItemType = UploadItemType.A Then
                Return GetCachedPortalInfo(CType(item.Item, AlbumInfo).PortalId)
            Else
                Dim album As AlbumInfo
                SyncLock Me.previousAlbumLock
                    If Me.previousAlbum.ItemId <> CType(item.Item, PhotoInfo).AlbumId Then
                        Me.previousAlbum = AlbumController.Get(CType(item.Item, PhotoInfo).AlbumId)
                    End If
                    album = Me.previousAlbum
                End SyncLock
                ' Photo items get their module id here, and UploadUMGItem later builds the
                ' FileSystemController from it, so this must run before that.
                item.ModuleId = album.ModuleId
                Return GetCachedPortalInfo(album.PortalId)
            End If

        End Function

#End Region

#Region "3s Interface"

        ' Prepare 3s query
        Private Function GetQuery() As Affirma.ThreeSharp.Query.ThreeSharpQuery

            ' Created once from the fields set in DoWork and reused by every upload, over HTTPS.
            If Me.query Is Nothing Then

                Dim config As New Affirma.ThreeSharp.ThreeSharpConfig
                config.AwsSecretAccessKey = Me.secretAccessKey
                config.AwsAccessKeyID = Me.accessKeyId
                config.ConnectionLimit = 20
                config.IsSecure = True
                config.Format = Affirma.ThreeSharp.CallingFormat.OrdinaryCalling
                Me.query = New Affirma.ThreeSharp.Query.ThreeSharpQuery(config)

            End If

            Return Me.query

        End Function

        ' Get relative file path in s3
        Private Function GetRelativePath(ByVal portalHome As String, ByVal path As String) As String
            Dim relativePath As String = path.Substring(path.IndexOf(portalHome) + portalHome.Length)
            relativePath = portalHome & relativePath
            relativePath = relativePath.Replace("\", "/")
            Return relativePath
        End Function

        ' Upload file
        Private Sub UploadUMGItem(ByVal item As UploadItem)

            ' portalinfo
            Dim pi As DotNetNuke.Entities.Portals.PortalInfo = GetPortalInfo(item)
            ' basePath is the site root, found by cutting the home directory and one separator off
            ' its mapped path. With HomeDirectory "Portals/0" and map path "C:\site\Portals\0\",
            ' 18 - 9 - 1 = 8 gives "C:\site\", and basePath plus "Portals/0/..." with slashes
            ' turned round is the file on disk.
            Dim homeDirectory As String = pi.HomeDirectory
            Dim basePath As String = pi.HomeDirectoryMapPath
            basePath = basePath.Substring(0, basePath.Length - homeDirectory.Length - 1)

            ' transfer album
            If item.ItemType = UploadItemType.A Then

                Dim album As AlbumInfo = CType(item.Item, AlbumInfo)

                ' check if need upload for media
                Dim itemTitle As String = ""
                Dim newItemFullUrl As String = ""
                Dim fileNeedToBeUploaded As Boolean = False
                Dim audioNeedToBeUploaded As Boolean = False
                Dim fileOldServerPath As String = ""
                Dim audioOldServerPath As String = ""
                ' A value that is non-empty and not a URL is a local file name; a URL counts as
                ' already moved. An album with neither a local logo nor local audio returns
                ' without logging.
                If Not Utility.IsURL(album.Logo) And album.Logo <> "" Then
                    fileNeedToBeUploaded = True
                    itemTitle = "album logo"
                End If
                If Not Utility.IsURL(album.Audio) And album.Audio <> "" Then
                    audioNeedToBeUploaded = True
                    If itemTitle <> "" Then
                        itemTitle &= " and "
                    End If
                    itemTitle &= "background music"
                End If
                If itemTitle = "" Then
                    Exit Sub
                End If

                ' start
                Me.logHandler.Log("Prepare to upload " & itemTitle & " in '" & album.Title & "'(ID=" & album.ItemId.ToString & ")")

                ' upload file
                Dim mediaAwsKey As String = ""
                Dim audioAwsKey As String = ""
                Dim audioFullUrl As String = ""
                If fileNeedToBeUploaded Then
                    ' Album logos are read from the album's "tn" folder and music from its "mp3"
                    ' folder.
                    fileOldServerPath = homeDirectory & "/" & album.ServerPath_Left & "/tn/" & album.Logo
                    newItemFullUrl = UploadFile(basePath, fileOldServerPath, homeDirectory, mediaAwsKey)
                End If
                If audioNeedToBeUploaded Then
                    audioOldServerPath = homeDirectory & "/" & album.ServerPath_Left & "/mp3/" & album.Audio
                    audioFullUrl = UploadFile(basePath, audioOldServerPath, homeDirectory, audioAwsKey)
                End If

                ' update record
                If ((newItemFullUrl <> "" Or Not fileNeedToBeUploaded) And (audioFullUrl <> "" Or Not audioNeedToBeUploaded)) Then

                    ' The record is changed only if every needed upload returned a URL. If the
                    ' logo uploads but the audio fails, nothing is saved and both local files
                    ' stay, although the logo object is already in the bucket.
                    Me.logHandler.Log("Successfully uploaded " & itemTitle & " in '" & album.Title & "'(ID=" & album.ItemId.ToString & ")")
                    album.AWS_Bucket = Me.AWS_Bucket
                    If fileNeedToBeUploaded Then
                        album.AWS_LogoKey = mediaAwsKey
                        album.Logo = newItemFullUrl
                    End If
                    If audioNeedToBeUploaded Then
                        album.AWS_AudioKey = audioAwsKey
                        album.Audio = audioFullUrl
                    End If
                    ' Unlike the photo branch, an exception from this update is not caught, so it
                    ' reaches EndInvoke and counts as a failed item, and the local files are kept.
                    Dim fc As New FileSystemController(pi, album.ModuleId)
                    AlbumController.Update(fc, album)

                    ' delete local file
                    If fileNeedToBeUploaded Then
                        ' Local copies are removed only after the record points to S3.
                        File.Delete(basePath & fileOldServerPath.Replace("/", "\"))
                    End If
                    If audioNeedToBeUploaded Then
                        File.Delete(basePath & audioOldServerPath.Replace("/", "\"))
                    End If

                Else
                    Me.logHandler.Log("Failed to upload " & itemTitle & " in '" & album.Title & "'(ID=" & album.ItemId.ToString & ")")
                End If

            ElseIf item.ItemType = UploadItemType.P Then

                ' transfer photo
                Dim photo As PhotoInfo = CType(item.Item, PhotoInfo)

                ' get album info
                Dim alb As AlbumInfo = AlbumController.Get(photo.AlbumId)

                ' check if need upload for media
                Dim itemTitle As String = ""
                Dim newThumbImgFullUrl As String = ""
                Dim newPhotoImgFullUrl As String = ""
                Dim newResourceFullUrl As String = ""
                Dim thumbImgNeedToBeUploaded As Boolean = False
                Dim photoImgNeedToBeUploaded As Boolean = False
                Dim resourceNeedToBeUploaded As Boolean = False
                Dim thumbOldServerPath As String = ""
                Dim photoOldServerPath As String = ""
                Dim resourceOldServerPath As String = ""
                ' With no thumbnail name, the media file name is used, so the thumbnail path
                ' becomes thumbs/ plus the Src name, alongside the media upload itself.
                Dim thumbImgUrl As String = photo.TnSrc
                If thumbImgUrl = "" Then
                    thumbImgUrl = photo.Src
                End If
                If Not Utility.IsURL(thumbImgUrl) And thumbImgUrl <> "" Then
                    thumbImgNeedToBeUploaded = True
                    itemTitle = "thumbnail"
                End If
                If Not Utility.IsURL(photo.Src) And photo.Src <> "" Then
                    photoImgNeedToBeUploaded = True
                    If itemTitle <> "" Then
                        itemTitle &= " and "
                    End If
                    itemTitle &= "media file"
                End If
                If Not Utility.IsURL(photo.ResName) And photo.ResName <> "" Then
                    resourceNeedToBeUploaded = True
                    If itemTitle <> "" Then
                        itemTitle &= " and "
                    End If
                    itemTitle &= "raw file"
                End If
                If itemTitle = "" Then Exit Sub

                ' take start
                Me.logHandler.Log("Prepare to upload " & itemTitle & " of media '" & photo.Title & "'(ID=" & photo.ItemId.ToString & ")")

                ' upload file
                Dim thumbAwsKey As String = ""
                Dim photoAwsKey As String = ""
                Dim resourceAwsKey As String = ""
                If thumbImgNeedToBeUploaded Then
                    thumbOldServerPath = homeDirectory & "/" & alb.ServerPath_Left & "/thumbs/" & thumbImgUrl
                    newThumbImgFullUrl = UploadFile(basePath, thumbOldServerPath, homeDirectory, thumbAwsKey)
                End If
                If photoImgNeedToBeUploaded Then
                    photoOldServerPath = homeDirectory & "/" & alb.ServerPath_Left & "/" & photo.Src
                    newPhotoImgFullUrl = UploadFile(basePath, photoOldServerPath, homeDirectory, photoAwsKey)
                End If
                If resourceNeedToBeUploaded Then
                    ' Raw files come from the album's "Downloads" folder, thumbnails from
                    ' "thumbs", and media files from the album folder itself.
                    resourceOldServerPath = homeDirectory & "/" & alb.ServerPath_Left & "/Downloads/" & photo.ResName
                    newResourceFullUrl = UploadFile(basePath, resourceOldServerPath, homeDirectory, resourceAwsKey)
                End If

                ' update record
                If ((newThumbImgFullUrl <> "" Or Not thumbImgNeedToBeUploaded) And (newPhotoImgFullUrl <> "" Or Not photoImgNeedToBeUploaded) And (newResourceFullUrl <> "" Or Not resourceNeedToBeUploaded)) Then

                    Me.logHandler.Log("Successfully uploaded photo '" & photo.Title & "'(ID=" & photo.ItemId.ToString & ")")

                    photo.AWS_Bucket = Me.AWS_Bucket

                    If thumbImgNeedToBeUploaded Then
                        photo.AWS_ThumbKey = thumbAwsKey
                        photo.TnSrc = newThumbImgFullUrl
                    End If
                    If photoImgNeedToBeUploaded Then
                        photo.AWS_PhotoKey = photoAwsKey
                        photo.Src = newPhotoImgFullUrl
                    End If
                    If resourceNeedToBeUploaded Then
                        photo.AWS_ResKey = resourceAwsKey
                        photo.ResName = newResourceFullUrl
                    End If
                    Dim fc As New FileSystemController(pi, item.ModuleId)
                    ' An update error is logged and the sub returns, so the local files are kept
                    ' and the item does not count as failed in DoWork.
                    Try
                        PhotoController.Update(fc, photo)
                    Catch ex As Exception
                        Me.logHandler.Log(ex.ToString())
                        Exit Sub
                    End Try

                    ' delete local file
                    If thumbImgNeedToBeUploaded Then
                        File.Delete(basePath & thumbOldServerPath.Replace("/", "\"))
                    End If
                    If photoImgNeedToBeUploaded Then
                        File.Delete(basePath & photoOldServerPath.Replace("/", "\"))
                    End If
                    If resourceNeedToBeUploaded Then
                        File.Delete(basePath & resourceOldServerPath.Replace("/", "\"))
                    End If

                Else
                    Me.logHandler.Log("Failed to upload photo '" & photo.Title & "'(ID=" & photo.ItemId.ToString & ")")
                End If

            End If

        End Sub

        ' Upload asset
        Private Function UploadFile(ByVal basePath As String, ByVal filename As String, ByVal portalHome As String, ByRef key As String) As String

            Dim awsRequest As Affirma.ThreeSharp.Model.ObjectAddRequest = Nothing
            Dim awsResponse As Affirma.ThreeSharp.Model.ObjectAddResponse = Nothing
            Dim res As String
            Try
                Dim redirectUrl As String = Nothing
                ' A HEAD listing of the bucket is sent first. If S3 answers TemporaryRedirect, its
                ' Location is kept and later joined to the key as the upload's redirect target.
                Dim listRequest As New Affirma.ThreeSharp.Model.BucketListRequest(Me.bucket)
                Dim listResponse As Affirma.ThreeSharp.Model.BucketListResponse
                listRequest.Method = "HEAD"
                listResponse = GetQuery().BucketList(listRequest)
                listResponse.DataStream.Close()
                If listResponse.StatusCode = Net.HttpStatusCode.TemporaryRedirect Then
                    redirectUrl = listResponse.Headers("Location").ToString
                End If
                ' The key is the portal-relative path, rewritten. With shortUrl on, portalHome
                ' "Portals/0" and file "Portals/0/UltraPhotoGallery/12/My Pic[1].jpg", the key
                ' becomes "12/My_Pic1.jpg". Replace acts on every match, not just the prefix.
                key = filename
                If shortUrl Then
                    If key.StartsWith(portalHome & "/UltraPhotoGallery/") Then
                        key = key.Replace(portalHome & "/UltraPhotoGallery/", "")
                    ElseIf key.StartsWith(portalHome & "/") Then
                        key = key.Replace(portalHome & "/", "")
                    End If
                End If
                key = key.Replace(" ", "_")
                key = key.Replace("[", "")
                key = key.Replace("]", "")
                awsRequest = New Affirma.ThreeSharp.Model.ObjectAddRequest(Me.bucket, key)
                ' The public-read ACL lets the returned URL be fetched without signing.
                awsRequest.Headers.Add("x-amz-acl", "public-read")
                ' The local path is built the same way as the path UploadUMGItem later deletes.
                awsRequest.LoadStreamWithFile(basePath & filename.Replace("/", "\"))
                If Not redirectUrl Is Nothing Then
                    awsRequest.RedirectUrl = redirectUrl & key
                End If
                awsResponse = GetQuery().ObjectAdd(awsRequest)
                awsResponse.DataStream.Close()
                Dim theNewFullUrl As String = "http://" + Me.bucket + ".s3.amazonaws.com/" & key
                ' A store that web.config's S3Url names gives the path form under it.
                Dim store As String = System.Configuration.ConfigurationManager.AppSettings("S3Url")
                If store <> "" Then theNewFullUrl = store & Me.bucket & "/" & key
                Me.logHandler.Log(filename & " -> " & theNewFullUrl & " OK")
                res = theNewFullUrl
            Catch ex As Exception
                ' Any failure yields "", which the callers take as a failed upload. The ByRef key
                ' may already hold its new value, but callers use it only when a URL comes back.
                If Not awsResponse Is Nothing AndAlso Not awsResponse.DataStream Is Nothing Then
                    awsResponse.DataStream.Close()
                End If
                Me.logHandler.Log(filename & " -> " & ex.ToString())
                res = ""
            End Try
            Return res

        End Function

#End Region

#Region "Cache"

        Private Sub CacheLastStartTime()

            ' Written in the current culture's date format, which ReadLastStartTime parses back
            ' with Date.Parse.
            Utility.WriteText(DotNetNuke.Common.Globals.ApplicationMapPath & "/AWSOperationScheduler_UMG.txt", Date.Now.ToString)

        End Sub

        Private Function ReadLastStartTime() As Date

            Dim val As String = Utility.ReadText(DotNetNuke.Common.Globals.ApplicationMapPath & "/AWSOperationScheduler_UMG.txt")
            Try
                ' Any parse failure, such as an empty or missing file, gives MinValue, and DoWork
                ' then skips the 15-minute check.
                Return Date.Parse(val)
            Catch ex As Exception
                Return Date.MinValue
            End Try

        End Function

#End Region

    End Class

    ''' <summary>
    ''' One unit of upload work: type A carries an AlbumInfo and type P a PhotoInfo. ModuleId is
    ''' filled in only for photos, by GetPortalInfo.
    ''' </summary>
    Public Class UploadItem

        Public Property ItemType As UploadItemType
        Public Property Item As Object
        Public Property ModuleId As Integer

        Public Sub New(ByVal type As UploadItemType, ByVal obj As Object)

            Me.ItemType = type
            Me.Item = obj

        End Sub

    End Class

End Namespace
