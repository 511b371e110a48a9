' Manages the files behind a media gallery module: album folders, album logos and audio, photos,
' their thumbnails and download copies, kept under the portal's home directory or, when an item
' carries an AWS key, in Amazon S3. The constructors capture portal paths and per-module settings
' once. The album and photo methods build folder paths from PortalRoot plus the album's ServerPath
' and call private GDI+ helpers that resize, convert, watermark, rotate or thumbnail an image and
' rewrite it as JPEG. They write the resulting names and sizes back onto the passed AlbumInfo or
' PhotoInfo. Most changing methods finish with ClearCache. S3 deletions go through a
' ThreeSharpQuery that is built on first use.
Imports System.Web
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Affirma.ThreeSharp
Imports Affirma.ThreeSharp.Model
Imports Affirma.ThreeSharp.Query
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Common.Utilities

''' <summary>
''' Settings are read only in the constructors, so a controller does not see module setting changes
''' made after it was created. WaterMark and WMPosition start empty and must be assigned before
''' AddPhoto for a watermark to be applied.
''' </summary>
Public Class FileSystemController

#Region " Private Members "
    Private _portalId As Integer

    ''' <summary>
    ''' Physical home directory. Every path here joins it directly to the album's ServerPath, with
    ''' no separator inserted between them.
    ''' </summary>
    Private _portalRoot As String

    Private _moduleId As Integer

    ''' <summary>
    ''' Raw ServerPath setting, which may be empty. The ServerPath property substitutes the module
    ''' folder in that case.
    ''' </summary>
    Private _serverPath As String

    ''' <summary>
    ''' When True, GenerateThumbnail center-crops to fill the box. When False it scales the whole
    ''' image to fit inside the box.
    ''' </summary>
    Private _fixedThumbnail As Boolean

    Private _linkOriginalFile As Boolean
    ''' <summary>
    ''' Built by GetQuery on first use and reused for every later S3 call by this instance.
    ''' </summary>
    Private query As ThreeSharpQuery
    ''' <summary>
    ''' Both keys start as Nothing and are fetched from host settings on first read of their
    ''' properties.
    ''' </summary>
    Private accessKeyId As String
    Private secretAccessKey As String
#End Region

#Region " Constructors "
    Public ReadOnly Property PortalId() As Integer
        Get
            Return _portalId
        End Get
    End Property

    ''' <summary>
    ''' Physical path of the portal home directory, taken from the portal settings passed to the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property PortalRoot() As String
        Get
            Return _portalRoot
        End Get
    End Property

    Public ReadOnly Property ModuleId() As Integer
        Get
            Return _moduleId
        End Get
    End Property
    ''' <summary>
    ''' In this class it is read only by ClearCache, which uses it to find the Cache folder to
    ''' empty. Album methods use the album's own ServerPath instead.
    ''' </summary>
    Public ReadOnly Property ServerPath() As String
        Get
            ' an empty setting is the module's own folder, as the gallery's controls read it
            If _serverPath = "" Then Return "UltraPhotoGallery\" & _moduleId.ToString
            Return _serverPath
        End Get
    End Property
    ''' <summary>
    ''' Both constructors do the same work, one from the current PortalSettings and one from a
    ''' PortalInfo. Each setting goes through UPGSetting, so a key the module never saved takes
    ''' Utility.GetUMGDefault's value before SafeToBoolean converts it.
    ''' </summary>
    Public Sub New(ByVal portalSettings As PortalSettings, ByVal moduleId As Integer)
        _portalId = portalSettings.PortalId
        _portalRoot = portalSettings.HomeDirectoryMapPath
        _moduleId = moduleId
        _serverPath = UPGSetting(_moduleId, UPGSettingKey_String.ServerPath.ToString())
        _fixedThumbnail = Utility.SafeToBoolean(UPGSetting(_moduleId, UPGSettingKey_Boolean.FixedThumbnailSize.ToString()))
        _linkOriginalFile = Utility.SafeToBoolean(UPGSetting(_moduleId, UPGSettingKey_Boolean.LinkOriginalFile.ToString()))
    End Sub

    Public Sub New(ByVal portalSettings As PortalInfo, ByVal moduleId As Integer)
        _portalId = portalSettings.PortalID
        _portalRoot = portalSettings.HomeDirectoryMapPath
        _moduleId = moduleId
        _serverPath = UPGSetting(_moduleId, UPGSettingKey_String.ServerPath.ToString())
        _fixedThumbnail = Utility.SafeToBoolean(UPGSetting(_moduleId, UPGSettingKey_Boolean.FixedThumbnailSize.ToString()))
        _linkOriginalFile = Utility.SafeToBoolean(UPGSetting(_moduleId, UPGSettingKey_Boolean.LinkOriginalFile.ToString()))
    End Sub
#End Region
    ''' <summary>
    ''' Physical path of the logo image stamped onto photos. An empty value makes AttachWatermark do
    ''' nothing.
    ''' </summary>
    Public Property WaterMark() As String
        Get
            Return _waterMark
        End Get
        Set(ByVal value As String)
            _waterMark = value
        End Set
    End Property
    Private _waterMark As String
    ''' <summary>
    ''' Recognised values are "UpperLeft", "UpperRight", "Center" and "LowerLeft". Any other value,
    ''' empty included, places the watermark at the lower right.
    ''' </summary>
    Public Property WMPosition() As String
        Get
            Return _watermarkPosition
        End Get
        Set(ByVal value As String)
            _watermarkPosition = value
        End Set
    End Property
    Private _watermarkPosition As String

#Region " Properties "

    ''' <summary>
    ''' Lazily loaded. If the host setting is empty, the check fails again on the next read and the
    ''' setting is fetched again.
    ''' </summary>
    Public ReadOnly Property AWS_AccessKeyId() As String
        Get
            If accessKeyId = "" Then
                accessKeyId = HostSettingsController.GetHostSettings("AWS_AccessKeyId_UMG")
            End If
            Return accessKeyId
        End Get
    End Property

    Public ReadOnly Property AWS_SecretAccessKey() As String
        Get
            If secretAccessKey = "" Then
                secretAccessKey = HostSettingsController.GetHostSettings("AWS_SecretAccessKey_UMG")
            End If
            Return secretAccessKey
        End Get
    End Property
#End Region


    ''' <summary>
    ''' A new ModuleController is created and the module's settings are fetched on every read. A key
    ''' that is present returns its stored value even when it is empty. Only a missing key falls
    ''' back to the default.
    ''' </summary>
    Public Shared ReadOnly Property UPGSetting(ByVal moduleId As Integer, ByVal key As String) As String
        Get
            Dim objModules As New DotNetNuke.Entities.Modules.ModuleController
            Dim objSettings As Hashtable = objModules.GetModuleSettings(moduleId)
            Dim strKey As String = key.ToString
            If objSettings.Contains(strKey) Then
                Return CType(objSettings(strKey), String)
            Else
                Return Utility.GetUMGDefault(strKey)
            End If
        End Get
    End Property

#Region " Album Methods "
    ''' <summary>
    ''' S3-hosted logo and audio are removed first, while their keys are still on the album object.
    ''' The local folder at ServerPath_Left is deleted afterwards.
    ''' </summary>
    Public Sub DeleteAlbum(ByVal objAlbumInfo As AlbumInfo)
        If objAlbumInfo.AWS_LogoKey <> "" Then
            DeleteFromAWS(objAlbumInfo.AWS_Bucket, objAlbumInfo.AWS_LogoKey)
        End If

        If objAlbumInfo.AWS_AudioKey <> "" Then
            DeleteFromAWS(objAlbumInfo.AWS_Bucket, objAlbumInfo.AWS_AudioKey)
        End If

        Utility.DeleteDirectory(PortalRoot + objAlbumInfo.ServerPath_Left.ToString())

        ClearCache()
    End Sub

    ''' <summary>
    ''' The folder and its Cache subfolder are created for every album. An RSS album returns right
    ''' after that, so it gets no thumbs, tn or mp3 folders and no cache clear.
    ''' </summary>
    Public Sub AddAlbum(ByVal objAlbumInfo As AlbumInfo)
        Utility.EnsureDirectory(PortalRoot + objAlbumInfo.ServerPath)
        Utility.EnsureDirectory(PortalRoot + objAlbumInfo.ServerPath + "\Cache")
        If objAlbumInfo.IsRss Then Return
        Utility.EnsureDirectory(PortalRoot + objAlbumInfo.ServerPath + "\thumbs")
        Utility.EnsureDirectory(PortalRoot + objAlbumInfo.ServerPath + "\tn")
        Utility.EnsureDirectory(PortalRoot + objAlbumInfo.ServerPath + "\mp3")

        ClearCache()
    End Sub

    ''' <summary>
    ''' The client file name is cut after the last backslash, because a posted FileName may include
    ''' a client-side path. Any current logo is detached first so its file is removed. The upload
    ''' lands in tn, and when both sizes are positive GenerateThumbnail overwrites it in place with
    ''' a JPEG fitted to the box.
    ''' </summary>
    Public Function AttachLogo(ByRef objAlbumInfo As AlbumInfo, ByVal file As HttpPostedFile, ByVal intWidth As Integer, ByVal intHeight As Integer) As String
        Dim strName As String = file.FileName.Substring(file.FileName.LastIndexOf("\") + 1)
        If objAlbumInfo.Logo <> "" Then
            DetachLogo(objAlbumInfo)
        End If
        Dim strLogoPath As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\tn\"
        Utility.EnsureDirectory(strLogoPath)

        Dim retValue As String = Utility.SafeUpload(objAlbumInfo.PortalId, strLogoPath, file, False)
        ' A refused upload is passed back, as AttachAudio does, and no logo is recorded.
        If retValue <> "" Then Return retValue

        If intWidth > 0 And intHeight > 0 Then
            ' Source and destination folders are the same and regeneration is forced. The uploaded
            ' file is therefore replaced under its original name, whatever its extension.
            GenerateThumbnail(strLogoPath, strLogoPath, strName, intWidth, intHeight, True)
        End If
        objAlbumInfo.Logo = strName

        Return ""
    End Function

    ''' <summary>
    ''' The logo is the album photo copied into tn under the same file name. A file of that name
    ''' already in tn is reused rather than copied again. It is then resized in place just like an
    ''' uploaded logo.
    ''' </summary>
    Public Function AttachLogo(ByRef objAlbumInfo As AlbumInfo, ByVal objPhoto As PhotoInfo, ByVal intWidth As Integer, ByVal intHeight As Integer) As String
        Dim strFilePath As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\" + objPhoto.Src
        Dim strFileName As String = strFilePath.Substring(strFilePath.LastIndexOf("\") + 1)

        If objAlbumInfo.Logo <> "" Then
            DetachLogo(objAlbumInfo)
        End If

        Dim strLogoPath As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\tn\"
        Utility.EnsureDirectory(strLogoPath)
        If Not IO.File.Exists(strLogoPath + strFileName) Then
            IO.File.Copy(strFilePath, strLogoPath + strFileName)
        End If

        If intWidth > 0 And intHeight > 0 Then
            GenerateThumbnail(strLogoPath, strLogoPath, strFileName, intWidth, intHeight, True)
        End If
        objAlbumInfo.Logo = strFileName
        Return ""
    End Function


    ''' <summary>
    ''' An S3 logo is deleted remotely and both the name and the key are cleared. A local logo is
    ''' deleted from tn. Only the local branch clears the cache.
    ''' </summary>
    Public Sub DetachLogo(ByRef objAlbumInfo As AlbumInfo)
        If objAlbumInfo.AWS_LogoKey <> "" Then
            DeleteFromAWS(objAlbumInfo.AWS_Bucket, objAlbumInfo.AWS_LogoKey)
            objAlbumInfo.Logo = ""
            objAlbumInfo.AWS_LogoKey = ""
        Else
            Utility.DeleteFile(PortalRoot + objAlbumInfo.ServerPath.ToString + "\tn", objAlbumInfo.[Logo])
            objAlbumInfo.Logo = ""
            ClearCache()
        End If
    End Sub

    ''' <summary>
    ''' Only names ending in ".mp3" are accepted, in any letter case. Any existing audio is detached
    ''' before the upload. The caption defaults to the file name without its extension, so "Track
    ''' 01.mp3" gives "Track 01". Upload messages are returned unchanged, and an empty string means
    ''' success.
    ''' </summary>
    Public Function AttachAudio(ByRef objAlbumInfo As AlbumInfo, ByVal file As HttpPostedFile) As String

        Dim strName As String = file.FileName.Substring(file.FileName.LastIndexOf("\") + 1)
        If IO.Path.GetExtension(strName).ToLower() = ".mp3" Then

            If objAlbumInfo.Audio <> "" Then
                DetachAudio(objAlbumInfo)
            End If
            Dim strLogoPath As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\mp3\"
            Utility.EnsureDirectory(strLogoPath)

            Dim retValue As String = Utility.SafeUpload(objAlbumInfo.PortalId, strLogoPath, file, False)
            If retValue = "" Then
                objAlbumInfo.Audio = strName
                objAlbumInfo.AudioCaption = IO.Path.GetFileNameWithoutExtension(strName)
            End If
            Return retValue
        Else
            Return "Invalid audio file."
        End If
    End Function

    ''' <summary>
    ''' This mirrors DetachLogo for the mp3 folder. The S3 branch clears the key as well and does
    ''' not clear the cache.
    ''' </summary>
    Public Sub DetachAudio(ByRef objAlbumInfo As AlbumInfo)
        If objAlbumInfo.AWS_AudioKey <> "" Then
            DeleteFromAWS(objAlbumInfo.AWS_Bucket, objAlbumInfo.AWS_AudioKey)
            objAlbumInfo.Audio = ""
            objAlbumInfo.AWS_AudioKey = ""
        Else
            Utility.DeleteFile(PortalRoot + objAlbumInfo.ServerPath.ToString + "\mp3", objAlbumInfo.Audio)
            objAlbumInfo.Audio = ""
            ClearCache()
        End If
    End Sub

#End Region

#Region " Image Methods "
    ''' <summary>
    ''' Slashes in PortalRoot are turned into backslashes before joining. Regeneration is forced,
    ''' and the fitted size comes back through the ByRef arguments. With a 120x90 album box and an
    ''' 800x400 photo, fRatio 6.67 exceeds 4.44, so the thumbnail is 120 by 400/6.67 = 60, and
    ''' 120x60 is stored on the photo.
    ''' </summary>
    Public Sub RegenerateThumnails(ByVal objPhotoInfo As PhotoInfo, ByVal objAlbumInfo As AlbumInfo)
        Dim intTnWidth As Integer = objAlbumInfo.TnWidth
        Dim intTnHeight As Integer = objAlbumInfo.TnHeight
        GenerateThumbnail(PortalRoot.Replace("/", "\") + objAlbumInfo.ServerPath + "\", PortalRoot.Replace("/", "\") + objAlbumInfo.ServerPath + "\thumbs\", objPhotoInfo.Src, intTnWidth, intTnHeight, True)
        objPhotoInfo.TnWidth = intTnWidth
        objPhotoInfo.TnHeight = intTnHeight
        ClearCache()
    End Sub
    ''' <summary>
    ''' The album is loaded only to find its folder. For each of the photo, thumbnail and download,
    ''' an S3 key takes precedence. Otherwise the local file is deleted, unless the stored name is a
    ''' URL.
    ''' </summary>
    Public Sub DeletePhoto(ByVal objPhotoInfo As PhotoInfo)

        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

        Dim strPath As String = PortalRoot + objAlbumInfo.ServerPath + "\"
        If objPhotoInfo.AWS_PhotoKey <> "" Then
            DeleteFromAWS(objPhotoInfo.AWS_Bucket, objPhotoInfo.AWS_PhotoKey)
        ElseIf Not Utility.IsURL(objPhotoInfo.Src) Then
            Utility.DeleteFile(strPath, objPhotoInfo.Src)
        End If

        Dim strThumbFileName As String = objPhotoInfo.TnSrc
        ' Image thumbnails are saved in thumbs under the photo's own name, so an empty TnSrc means
        ' the thumbnail file is named Src.
        If strThumbFileName = "" Then
            strThumbFileName = objPhotoInfo.Src
        End If
        If objPhotoInfo.AWS_ThumbKey <> "" Then
            DeleteFromAWS(objPhotoInfo.AWS_Bucket, objPhotoInfo.AWS_ThumbKey)
        ElseIf Not Utility.IsURL(strThumbFileName) Then
            strPath = PortalRoot + objAlbumInfo.ServerPath + "\thumbs\"
            Utility.DeleteFile(strPath, strThumbFileName)
        End If

        If objPhotoInfo.AWS_ResKey <> "" Then
            DeleteFromAWS(objPhotoInfo.AWS_Bucket, objPhotoInfo.AWS_ResKey)
        ElseIf Not Utility.IsURL(objPhotoInfo.ResName) Then
            strPath = PortalRoot + objAlbumInfo.ServerPath + "\Downloads\"
            Utility.DeleteFile(strPath, objPhotoInfo.ResName)
        End If

        ClearCache()
    End Sub

    ''' <summary>
    ''' Expects the uploaded file to already be in the album folder under objPhotoInfo.Src. Images
    ''' are renamed, resized or converted, measured, thumbnailed and then watermarked. Other media
    ''' without a thumbnail get a generated icon thumbnail. Src, sizes and TnSrc are updated on the
    ''' ByRef photo.
    ''' </summary>
    Public Function AddPhoto(ByRef objPhotoInfo As PhotoInfo, ByVal objAlbumInfo As AlbumInfo) As String
        Dim retValue As String = ""
        Dim intTnWidth As Integer = objAlbumInfo.TnWidth
        Dim intTnHeight As Integer = objAlbumInfo.TnHeight
        Dim strPath As String = PortalRoot + objAlbumInfo.ServerPath + "\"
        Dim strPathThumbs As String = strPath + "thumbs\"


        If objPhotoInfo.MediaType = MediaType.Image Then

            ' Renaming must come first, because every later step opens the file through
            ' objPhotoInfo.Src.
            If HasUnicodeCharacters(objPhotoInfo.Src) Then
                objPhotoInfo.Src = ReNameFile(strPath, objPhotoInfo.Src)
            End If
            If objAlbumInfo.AutoResizing Then
                Dim nWidth As Integer = objAlbumInfo.MaxPhotoWidth

                Dim nHeight As Integer = objAlbumInfo.MaxPhotoHeight

                ' nWidth and nHeight are passed ByRef, and on return they hold the size actually
                ' saved.
                ResizePicture(strPath + objPhotoInfo.Src, nWidth, nHeight)
                objPhotoInfo.MediaWidth = nWidth
                objPhotoInfo.MediaHeight = nHeight
            Else
                ' Files for which Utility.IsFlashSupported is False are re-saved as JPEG. Src then
                ' takes the new ".jpg" name, unless the conversion returned "".
                If Not Utility.IsFlashSupported(objPhotoInfo.Src) Then
                    Dim strNewFileName As String = ""
                    strNewFileName = SaveAsJpeg(strPath + objPhotoInfo.Src)
                    If strNewFileName <> "" Then
                        objPhotoInfo.Src = strNewFileName
                    End If
                End If

            End If


            ' A negative MediaWidth means the size is still unknown, so the file is opened only to
            ' read its dimensions.
            If objPhotoInfo.MediaWidth < 0 Then
                Dim bmpSrc As Image
                Try
                    bmpSrc = Image.FromFile((strPath + objPhotoInfo.Src).Replace("\", "/"))
                Catch ex As Exception
                    ' If the image cannot be loaded, the method returns at once, with no
                    ' thumbnail, watermark or cache clear.
                    Return ""
                End Try

                objPhotoInfo.MediaWidth = bmpSrc.Width
                objPhotoInfo.MediaHeight = bmpSrc.Height
                bmpSrc.Dispose()
            End If

            Try
                Utility.EnsureDirectory(strPathThumbs)
            Catch ex As Exception

            End Try

            ' Regeneration is not forced. If a thumbnail already exists it is kept, and the
            ' album's box size is stored unchanged, because GenerateThumbnail returns before
            ' fitting.
            GenerateThumbnail(strPath, strPathThumbs, objPhotoInfo.Src, intTnWidth, intTnHeight, False)
            objPhotoInfo.TnWidth = intTnWidth
            objPhotoInfo.TnHeight = intTnHeight
            retValue = ""

            ' The watermark is applied after the thumbnail, so thumbnails are made from the
            ' unmarked image.
            AttachWatermark(strPath + objPhotoInfo.Src)
        ElseIf objPhotoInfo.TnSrc = "" Then

            ' The Enum round trip yields the MediaType name. That name selects the icon
            ' "<name>.png" and, when Src has no extension, the flag image as well.
            Dim strMediaType As String = CType([Enum].Parse(GetType(MediaType), objPhotoInfo.MediaType.ToString()), MediaType).ToString()
            Dim strTnFileName As String
            Dim strLogoPath As String = System.Web.HttpContext.Current.Server.MapPath("~/Desktopmodules/UltraMediaGallery/images/")
            Dim strWatermarkPath As String = ""
            ' The flag image follows the file extension without its dot, so "report.pdf" uses
            ' fileflag\pdf.png.
            If Path.GetExtension(objPhotoInfo.Src) <> "" Then
                strWatermarkPath = strLogoPath + "fileflag\" + Path.GetExtension(objPhotoInfo.Src).Substring(1) + ".png"
            Else
                strWatermarkPath = strLogoPath + "fileflag\" + strMediaType + ".png"
            End If

            If objPhotoInfo.Src <> "" Then
                strTnFileName = Path.GetFileNameWithoutExtension(objPhotoInfo.Src) + ".jpg"
            Else
                ' Without a Src, the current tick count gives the thumbnail a name that is
                ' unlikely to clash.
                strTnFileName = DateTime.Now.Ticks.ToString() + ".jpg"
            End If
            If Not File.Exists(strPathThumbs + strTnFileName) Then
                GenerateMediaThumbnail(strLogoPath + strMediaType + ".png", strPathThumbs + strTnFileName, strWatermarkPath, intTnWidth, intTnHeight)
            End If
            objPhotoInfo.TnWidth = intTnWidth
            objPhotoInfo.TnHeight = intTnHeight
            objPhotoInfo.TnSrc = strTnFileName
        End If
        ClearCache()
        Return retValue
    End Function

    ''' <summary>
    ''' Creates an extra copy of the photo at a requested box size in a subfolder named after the
    ''' size, such as "200x150". Photos stored in S3 are skipped. Nothing is rebuilt if the file
    ''' already exists, and the fitted size that GenerateThumbnail returns is discarded.
    ''' </summary>
    Public Sub EnsureCustomThumbnail(ByVal objPhotoInfo As PhotoInfo, ByVal objAlbumInfo As AlbumInfo, ByVal intWidth As Integer, ByVal intHeight As Integer)
        If objPhotoInfo.AWS_PhotoKey <> "" Then
            Return
        Else
            Dim str As String = PortalRoot + objAlbumInfo.ServerPath + "\" + intWidth.ToString + "x" + intHeight.ToString + "\"
            If Not IO.File.Exists(str + objPhotoInfo.Src) Then

                Utility.EnsureDirectory(str)
                Dim sourcePath As String = PortalRoot + objAlbumInfo.ServerPath + "\"
                GenerateThumbnail(sourcePath, str, objPhotoInfo.Src, intWidth, intHeight)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The original is rotated and saved over itself, then its thumbnail is rebuilt with forced
    ''' regeneration and the new size is stored. When the file is missing nothing is touched, but
    ''' the cache is still cleared.
    ''' </summary>
    Public Sub RotatePhoto(ByRef objPhotoInfo As PhotoInfo, ByVal objAlbumInfo As AlbumInfo, ByVal type As RotateFlipType)
        Dim strPath As String = PortalRoot + objAlbumInfo.ServerPath + "\"
        If IO.File.Exists(strPath + objPhotoInfo.Src) Then

            Dim strPathThumbs As String = strPath + "thumbs\"
            RotatePicture(strPath + objPhotoInfo.Src, type)

            Dim intTnWidth As Integer = objAlbumInfo.TnWidth
            Dim intTnHeight As Integer = objAlbumInfo.TnHeight
            GenerateThumbnail(strPath, strPathThumbs, objPhotoInfo.Src, intTnWidth, intTnHeight, True)
            objPhotoInfo.TnWidth = intTnWidth
            objPhotoInfo.TnHeight = intTnHeight


        End If
        ClearCache()
    End Sub

    ''' <summary>
    ''' The posted file is uploaded under its client name, then moved to a GUID-based name with the
    ''' same extension, so "a.zip" becomes "&lt;guid&gt;.zip". The original name, size and content
    ''' type are recorded, and the download count is reset.
    ''' </summary>
    Public Function AddDownload(ByRef objPhotoInfo As PhotoInfo, ByVal stream As HttpPostedFile) As String
        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)
        Dim intLen As Integer = stream.ContentLength
        Dim strType As String = stream.ContentType

        Dim strPath As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\Downloads\"
        Dim strName As String = stream.FileName.Substring(stream.FileName.LastIndexOf("\") + 1)
        Dim strNewName As String = RandomizeFileName(strPath, strName)
        Utility.EnsureDirectory(strPath)
        Dim retValue As String = Utility.SafeUpload(objAlbumInfo.PortalId, strPath, stream, False)
        If retValue = "" Then
            IO.File.Move(strPath + strName, strPath + strNewName)
            objPhotoInfo.ResOriginalName = strName
            objPhotoInfo.ResName = strNewName
            objPhotoInfo.ResSize = intLen
            objPhotoInfo.ResContentType = strType
            objPhotoInfo.ResDownloads = 0
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Copies a file from the album folder into Downloads under a GUID-based name. Reading Length
    ''' fails both for a missing file and for one too large for Integer, and in either case "Bad
    ''' file" is returned before anything is copied. The content type is always recorded as
    ''' "image/pjpeg".
    ''' </summary>
    Public Function AddDownload(ByRef objPhotoInfo As PhotoInfo, ByVal strFile As String) As String
        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

        Dim strPathOld As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\"
        Dim strPath As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\Downloads\"

        Dim info As New System.IO.FileInfo(strPathOld + strFile)
        Dim intLen As Integer = 0
        Try
            intLen = CType(info.Length, Integer)
        Catch
            Return "Bad file"
        End Try
        Dim strType As String = "image/pjpeg"

        Dim strNewName As String = RandomizeFileName(strPath, strFile)
        Utility.EnsureDirectory(strPath)
        IO.File.Copy(strPathOld + strFile, strPath + strNewName)

        objPhotoInfo.ResOriginalName = strFile
        objPhotoInfo.ResName = strNewName
        objPhotoInfo.ResSize = intLen
        objPhotoInfo.ResContentType = strType
        objPhotoInfo.ResDownloads = 0
        Return ""
    End Function

    ''' <summary>
    ''' A Nothing photo is ignored. After the file or S3 object is removed, every download field and
    ''' the S3 key are reset on the object. No cache clear is done.
    ''' </summary>
    Public Sub DeleteDownload(ByVal objPhotoInfo As PhotoInfo)
        If objPhotoInfo Is Nothing Then
            Return
        End If
        If objPhotoInfo.AWS_ResKey <> "" Then
            DeleteFromAWS(objPhotoInfo.AWS_Bucket, objPhotoInfo.AWS_ResKey)
        Else

        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)


        Dim strPath As String = PortalRoot + objAlbumInfo.ServerPath.ToString + "\Downloads\"
        Utility.DeleteFile(strPath, objPhotoInfo.ResName)
        End If
        objPhotoInfo.ResName = Nothing
        objPhotoInfo.ResOriginalName = Nothing
        objPhotoInfo.ResPrice = 0D
        objPhotoInfo.ResSize = 0
        objPhotoInfo.ResContentType = Nothing
        objPhotoInfo.ResCreatedDate = Nothing
        objPhotoInfo.ResDownloads = 0
        objPhotoInfo.AWS_ResKey = Nothing
    End Sub

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Uses the JPEG encoder at quality 90 when one is installed, and otherwise the default JPEG
    ''' save. The output is JPEG even when the path has another extension.
    ''' </summary>
    Private Sub SaveJpeg(ByVal strPath As String, ByVal i As Image)
        Dim jgpEncoder As ImageCodecInfo = GetImageCodec()
        If jgpEncoder Is Nothing Then
            i.Save(strPath.Replace("\", "/"), ImageFormat.Jpeg)
        Else
            Dim myEncoderParameters As New EncoderParameters()


            myEncoderParameters.Param(0) = New EncoderParameter(Encoder.Quality, CType(90, Long))

            i.Save(strPath.Replace("\", "/"), jgpEncoder, myEncoderParameters)
        End If


    End Sub
    ''' <summary>
    ''' The photo is redrawn onto a fresh 24-bit bitmap and the logo is drawn over it. The color map
    ''' and matrix are added to the attributes only after the photo is drawn, so they affect just
    ''' the logo. The result overwrites the source file.
    ''' </summary>
    Private Sub AttachWatermark(ByVal strFilePath As String)
        If WaterMark = "" Then Return
        Dim imgOutput As Image
        Try
            imgOutput = Image.FromFile(strFilePath.Replace("\", "/"))
        Catch ex As Exception
            Return
        End Try
        Dim intWidth As Integer = imgOutput.Width, intHeight As Integer = imgOutput.Height
        ' Image.FromFile keeps the source file locked, so all drawing goes to a separate bitmap.
        ' The original is disposed before SaveJpeg writes to the same path.
        Dim imgPhoto As Image = New Bitmap(intWidth, intHeight, PixelFormat.Format24bppRgb)
        Dim grPhoto As Graphics = Graphics.FromImage(imgPhoto)
        Dim attributes As System.Drawing.Imaging.ImageAttributes = New ImageAttributes()
        attributes.SetWrapMode(WrapMode.TileFlipXY)

        grPhoto.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        grPhoto.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        grPhoto.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        grPhoto.DrawImage(imgOutput, New Rectangle(0, 0, intWidth, intHeight), 0, 0, intWidth, intHeight, GraphicsUnit.Pixel, attributes)
        Dim imgLogo As Image
        Try
            imgLogo = Image.FromFile(WaterMark.Replace("\", "/"))
        Catch ex As Exception
            Return
        End Try
        Dim cmLogoMap As ColorMap = New ColorMap()
        ' Pure green pixels in the logo are remapped to fully transparent.
        cmLogoMap.OldColor = Color.FromArgb(255, 0, 255, 0)
        cmLogoMap.NewColor = Color.FromArgb(0, 0, 0, 0)
        Dim cmColorMap() As System.Drawing.Imaging.ColorMap = {cmLogoMap}
        attributes.SetRemapTable(cmColorMap, ColorAdjustType.Bitmap)


        ' Only the alpha diagonal differs from the identity matrix. A value of 0.5 draws the logo
        ' at half opacity.
        Dim matrixItems()() As Single = {New Single() {1.0F, 0.0F, 0.0F, 0.0F, 0.0F}, New Single() {0.0F, 1.0F, 0.0F, 0.0F, 0.0F}, New Single() {0.0F, 0.0F, 1.0F, 0.0F, 0.0F}, New Single() {0.0F, 0.0F, 0.0F, 0.5F, 0.0F}, New Single() {0.0F, 0.0F, 0.0F, 0.0F, 1.0F}}
        Dim colorMatrix As ColorMatrix = New ColorMatrix(matrixItems)
        attributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)


        ' There is a 20-pixel margin from the chosen edges. For an 800x600 photo and a 100x50
        ' logo, the default lower right gives (680, 530) and "Center" gives (350, 275).
        Dim intPosAdjust As Integer = 20
        Dim targetX As Integer, targetY As Integer

        If WMPosition = "UpperLeft" Then
            targetX = intPosAdjust
            targetY = intPosAdjust
        ElseIf WMPosition = "UpperRight" Then
            targetX = intWidth - imgLogo.Width - intPosAdjust
            targetY = intPosAdjust
        ElseIf WMPosition = "Center" Then
            targetX = CInt((intWidth - imgLogo.Width) / 2)
            targetY = CInt((intHeight - imgLogo.Height) / 2)
        ElseIf WMPosition = "LowerLeft" Then
            targetX = intPosAdjust
            targetY = intHeight - imgLogo.Height - intPosAdjust
        Else
            targetX = intWidth - imgLogo.Width - intPosAdjust
            targetY = intHeight - imgLogo.Height - intPosAdjust
        End If

        Dim destRect2 As New Rectangle(targetX, targetY, imgLogo.Width, imgLogo.Height)
        grPhoto.DrawImage(imgLogo, destRect2, 0, 0, imgLogo.Width, imgLogo.Height, GraphicsUnit.Pixel, attributes)
        Try
            ' Metadata items are copied one by one. Any item the new bitmap rejects is skipped.
            For Each item As PropertyItem In imgOutput.PropertyItems
                Try
                    imgPhoto.SetPropertyItem(item)
                Catch
                End Try
            Next item
        Catch

        End Try

        imgOutput.Dispose()
        grPhoto.Dispose()
        SaveJpeg(strFilePath, imgPhoto)
        imgPhoto.Dispose()
    End Sub
    ''' <summary>
    ''' Shrinks an image to fit inside a box, keeping its aspect ratio, and overwrites it as JPEG.
    ''' The ByRef size arguments are both the limits on input and the saved size on output. If both
    ''' limits are zero or less, or the image already fits, the size stays the original. Such a file
    ''' is left untouched when Utility.IsFlashSupported is True, and otherwise it is re-encoded at
    ''' that size.
    ''' </summary>
    Private Sub ResizePicture(ByVal strFilePath As String, ByRef intThumbnailWidth As Integer, ByRef intThumbnailHeight As Integer)
        Dim imgOutput As Image
        Try
            imgOutput = Image.FromFile(strFilePath.Replace("\", "/"))
        Catch ex As Exception
            Return
        End Try

        Dim intWidth As Integer = imgOutput.Width, intHeight As Integer = imgOutput.Height
        If intThumbnailWidth <= 0 And intThumbnailHeight <= 0 Then
            intThumbnailWidth = intWidth
            intThumbnailHeight = intHeight
            If Utility.IsFlashSupported(strFilePath) Then
                imgOutput.Dispose()
                Return
            End If
        ElseIf intWidth <= intThumbnailWidth And intHeight <= intThumbnailHeight Then
            intThumbnailWidth = intWidth
            intThumbnailHeight = intHeight
            If Utility.IsFlashSupported(strFilePath) Then
                imgOutput.Dispose()
                Return
            End If
        End If

        Dim intTargetWidth As Integer = intThumbnailWidth
        Dim intTargetHeight As Integer = intThumbnailHeight

        ' These are the scale factors needed for each dimension, and the larger one decides. For
        ' example, 2000x1000 into 800x600 gives 2.5 against 1.67, so the result is 800 by 1000/2.5
        ' = 400.
        Dim fOriginalRatio As Double = intHeight / intThumbnailHeight
        Dim fRatio As Double = intWidth / intThumbnailWidth


        If fRatio > fOriginalRatio Then
            intTargetWidth = intThumbnailWidth
            intTargetHeight = CInt(intHeight / fRatio)
            intThumbnailHeight = intTargetHeight
        Else
            intTargetHeight = intThumbnailHeight
            intTargetWidth = CInt(intWidth / fOriginalRatio)
            intThumbnailWidth = intTargetWidth
        End If

        Dim imgPhoto As Image = New Bitmap(intTargetWidth, intTargetHeight, PixelFormat.Format24bppRgb)


        Dim grPhoto As Graphics = Graphics.FromImage(imgPhoto)
        grPhoto.Clear(Color.White)
        Dim unit As GraphicsUnit = GraphicsUnit.Pixel
        Dim attributes As System.Drawing.Imaging.ImageAttributes = New ImageAttributes()
        attributes.SetWrapMode(WrapMode.TileFlipXY)

        grPhoto.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        grPhoto.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        grPhoto.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        grPhoto.DrawImage(imgOutput, New Rectangle(0, 0, intTargetWidth, intTargetHeight), 0, 0, intWidth, intHeight, unit, attributes)
        Try
            For Each item As PropertyItem In imgOutput.PropertyItems
                Try
                    imgPhoto.SetPropertyItem(item)
                Catch
                End Try
            Next item
        Catch
        End Try

        imgOutput.Dispose()
        grPhoto.Dispose()
        SaveJpeg(strFilePath, imgPhoto)
        imgPhoto.Dispose()
    End Sub
    ''' <summary>
    ''' Writes a ".jpg" copy beside the source, then deletes the source, ignoring any failure to
    ''' delete. It returns only the new file name, not the path, or "" when the source cannot be
    ''' loaded.
    ''' </summary>
    Private Function SaveAsJpeg(ByVal strFilePath As String) As String
        Dim imgOutput As Image
        Try
            imgOutput = Image.FromFile(strFilePath.Replace("\", "/"))
        Catch ex As Exception
            Return ""
        End Try

        Dim strNewFilePath As String
        Dim strPath = Path.GetDirectoryName(strFilePath)
        Dim strFileName = Path.GetFileNameWithoutExtension(strFilePath)
        Dim strFileExt = Path.GetExtension(strFilePath)
        strNewFilePath = strFileName + ".jpg"

        SaveJpeg(strPath + "\" + strNewFilePath, imgOutput)

        imgOutput.Dispose()


        Try
            System.IO.File.Delete(strFilePath)
        Catch ex As Exception
        End Try

        Return strNewFilePath
    End Function

    ''' <summary>
    ''' Fit mode scales the whole image into the box and returns the fitted size through the ByRef
    ''' arguments. It has no size check, so small sources are enlarged: 60x40 into 120x90 becomes
    ''' 120x80. Fixed mode keeps the box size and crops the source. An existing thumbnail is kept
    ''' unless bolRegenerate is True.
    ''' </summary>
    Public Sub GenerateThumbnail(ByVal strSrcPath As String, ByVal strDestPath As String, ByVal strFileName As String, ByRef intThumbnailWidth As Integer, ByRef intThumbnailHeight As Integer, Optional ByVal bolRegenerate As Boolean = False)
        Dim strThumbFilePath As String = strDestPath + strFileName
        If File.Exists(strThumbFilePath) And Not bolRegenerate Then
            Return
        End If
        Dim strFilePath As String = strSrcPath + strFileName
        Dim imgOutput As Image
        Try
            imgOutput = Image.FromFile(strFilePath.Replace("\", "/"))
        Catch ex As Exception

            Return
        End Try

        Dim intWidth As Integer = imgOutput.Width, intHeight As Integer = imgOutput.Height
        Dim intTargetWidth As Integer = intThumbnailWidth
        Dim intTargetHeight As Integer = intThumbnailHeight

        Dim fOriginalRatio As Double = intHeight / intThumbnailHeight
        Dim fRatio As Double = intWidth / intThumbnailWidth
        Dim rectSrc As Rectangle
        ' Fixed mode crops the center of the source to the box's shape. For 800x400 into 120x90,
        ' changeX = 800 - 533 = 267, so the source rectangle starts at x 134 with width 533 and is
        ' drawn at 120x90. A source narrower than the box keeps its own width.
        If Me._fixedThumbnail Then
            If fRatio < 1 Then
                intTargetWidth = intWidth
            End If
            If fOriginalRatio < 1 Then
                intTargetHeight = intThumbnailHeight
            End If
            If fRatio > fOriginalRatio Then
                Dim changeX As Integer = intWidth - CType(intThumbnailWidth * fOriginalRatio, Integer)
                rectSrc = New Rectangle(CType(changeX / 2, Integer), 0, intWidth - changeX, intHeight)
            Else
                Dim changeY As Integer = intHeight - CType(intThumbnailHeight * fRatio, Integer)
                rectSrc = New Rectangle(0, CType(changeY / 2, Integer), intWidth, intHeight - changeY)
            End If
        Else
            rectSrc = New Rectangle(0, 0, intWidth, intHeight)
            If fRatio > fOriginalRatio Then
                intTargetWidth = intThumbnailWidth
                intTargetHeight = CInt(intHeight / fRatio)
                intThumbnailHeight = intTargetHeight
            Else
                intTargetHeight = intThumbnailHeight
                intTargetWidth = CInt(intWidth / fOriginalRatio)
                intThumbnailWidth = intTargetWidth
            End If
        End If


        Dim imgPhoto As Image = New Bitmap(intTargetWidth, intTargetHeight, PixelFormat.Format24bppRgb)
        Dim grPhoto As Graphics = Graphics.FromImage(imgPhoto)
        grPhoto.Clear(Color.White)
        Dim unit As GraphicsUnit = GraphicsUnit.Pixel
        Dim attributes As System.Drawing.Imaging.ImageAttributes = New ImageAttributes()
        attributes.SetWrapMode(WrapMode.TileFlipXY)

        grPhoto.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        grPhoto.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        grPhoto.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        grPhoto.DrawImage(imgOutput, New Rectangle(0, 0, intTargetWidth, intTargetHeight), rectSrc.X, rectSrc.Y, rectSrc.Width, rectSrc.Height, unit, attributes)

        imgOutput.Dispose()
        grPhoto.Dispose()

        ' The thumbnail keeps the source file name but is always JPEG-encoded.
        SaveJpeg(strThumbFilePath, imgPhoto)
        imgPhoto.Dispose()
    End Sub

    ''' <summary>
    ''' The output is always exactly intThumbnailWidth by intThumbnailHeight on white. An icon
    ''' smaller than the box in either dimension is centered at its own size. A larger one is
    ''' center-cropped to the box's shape and scaled. For example, a 64x64 icon in a 120x90 box is
    ''' drawn at (28, 13). An existing output file is kept, and a flag image that is missing is left out.
    ''' </summary>
    Public Sub GenerateMediaThumbnail(ByVal strFilePath As String, ByVal strThumbnailPath As String, ByVal waterMark As String, ByRef intThumbnailWidth As Integer, ByRef intThumbnailHeight As Integer)

        If File.Exists(strThumbnailPath) Then
            Return
        End If

        Dim imgOutput As Image
        Try
            imgOutput = Image.FromFile(strFilePath.Replace("\", "/"))
        Catch ex As Exception

            Return
        End Try


        Dim intWidth As Integer = imgOutput.Width, intHeight As Integer = imgOutput.Height
        ' In the crop branch, a 128x128 icon in a 120x90 box gives changeY = 128 - 96 = 32. The
        ' source rectangle is then (0, 16, 128, 96).
        Dim fOriginalRatio As Double = intHeight / intThumbnailHeight
        Dim fRatio As Double = intWidth / intThumbnailWidth
        Dim rectTargetDest As Rectangle
        Dim rectTargetSrc As Rectangle

        If intWidth < intThumbnailWidth Or intHeight < intThumbnailHeight Then
            rectTargetDest = New Rectangle(CType((intThumbnailWidth - intWidth) / 2, Int32), CType((intThumbnailHeight - intHeight) / 2, Int32), intWidth, intHeight)
            rectTargetSrc = New Rectangle(0, 0, intWidth, intHeight)
        Else
            rectTargetDest = New Rectangle(0, 0, intThumbnailWidth, intThumbnailHeight)
            If fRatio > fOriginalRatio Then

                Dim changeX As Integer = intWidth - CType(intThumbnailWidth * fOriginalRatio, Integer)
                rectTargetSrc = New Rectangle(CType(changeX / 2, Integer), 0, intWidth - changeX, intHeight)

            Else
                Dim changeY As Integer = intHeight - CType(intThumbnailHeight * fRatio, Integer)
                rectTargetSrc = New Rectangle(0, CType(changeY / 2, Integer), intWidth, intHeight - changeY)
            End If
        End If


        Dim imgPhoto As Image = New Bitmap(intThumbnailWidth, intThumbnailHeight, PixelFormat.Format24bppRgb)

        Dim grPhoto As Graphics = Graphics.FromImage(imgPhoto)
        grPhoto.Clear(Color.White)
        Dim unit As GraphicsUnit = GraphicsUnit.Pixel
        Dim attributes As System.Drawing.Imaging.ImageAttributes = New ImageAttributes()
        attributes.SetWrapMode(WrapMode.TileFlipXY)

        grPhoto.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        grPhoto.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        grPhoto.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        grPhoto.DrawImage(imgOutput, New Rectangle(rectTargetDest.X, rectTargetDest.Y, rectTargetDest.Width, rectTargetDest.Height), rectTargetSrc.X, rectTargetSrc.Y, rectTargetSrc.Width, rectTargetSrc.Height, unit, attributes)

        ' The flag image is drawn unscaled at the top-left corner, over the icon.
        If Not waterMark = "" AndAlso File.Exists(waterMark.Replace("\", "/")) Then
            Dim imgWatermark As Image = Image.FromFile(waterMark.Replace("\", "/"))

            grPhoto.DrawImage(imgWatermark, New Point(0, 0))

            imgWatermark.Dispose()
        End If


        imgOutput.Dispose()
        grPhoto.Dispose()

        SaveJpeg(strThumbnailPath, imgPhoto)
        imgPhoto.Dispose()

    End Sub

    ''' <summary>
    ''' RotateNoneFlipNone is 0, so a type of 0 returns without writing anything. Width and height
    ''' are read before RotateFlip, so the new bitmap is height by width, the shape of an image
    ''' turned a quarter. It is saved over the source, with its metadata copied.
    ''' </summary>
    Private Sub RotatePicture(ByVal strFileSrc As String, ByVal type As RotateFlipType)
        Dim imgOutput As Image
        Try
            imgOutput = Image.FromFile(strFileSrc.Replace("\", "/"))
        Catch ex As Exception

            Return
        End Try
        Dim intWidth As Integer = imgOutput.Width, intHeight As Integer = imgOutput.Height

        If type > 0 Then
            imgOutput.RotateFlip(type)
        Else

            Return
        End If

        Dim imgPhoto As Image = New Bitmap(intHeight, intWidth, PixelFormat.Format24bppRgb)

        Dim grPhoto As Graphics = Graphics.FromImage(imgPhoto)
        grPhoto.Clear(Color.White)
        Dim unit As GraphicsUnit = GraphicsUnit.Pixel

        grPhoto.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        grPhoto.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        grPhoto.DrawImage(imgOutput, New Rectangle(0, 0, intHeight, intWidth), New Rectangle(0, 0, intHeight, intWidth), unit)
        Try
            For Each item As PropertyItem In imgOutput.PropertyItems
                Try
                    imgPhoto.SetPropertyItem(item)
                Catch
                End Try
            Next item
        Catch
        End Try
        imgOutput.Dispose()
        grPhoto.Dispose()

        SaveJpeg(strFileSrc, imgPhoto)
        imgPhoto.Dispose()

    End Sub

    ''' <summary>
    ''' Always clears the Cache folder under the controller's module ServerPath, whichever album
    ''' changed.
    ''' </summary>
    Private Sub ClearCache()
        ClearCache(PortalRoot + ServerPath + "\Cache")
    End Sub

    ''' <summary>
    ''' The calendar cache entry is removed even when the folder is missing. Only files directly in
    ''' the folder are deleted. The first deletion that fails ends the loop without an error.
    ''' </summary>
    Private Sub ClearCache(ByVal strRoot As String)
        FileSystemController.ClearCalendarCache()

        If Not Directory.Exists(strRoot) Then
            Return
        End If

        Try

            Dim files As String() = Directory.GetFiles(strRoot)
            For i As Integer = 0 To files.Length - 1
                File.Delete(files(i))
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub ClearCalendarCache()
        DataCache.RemoveCache("PhotoCalendar")
    End Sub

    ''' <summary>
    ''' Lets other code clear the same caches after changing gallery files.
    ''' </summary>
    Public Sub NofityChange()
        ClearCache()
    End Sub

    ''' <summary>
    ''' Every character that IsUnicode flags is removed, as are '#' and '%', in all their
    ''' occurrences. Leading spaces and extra leading dots are then trimmed. A name reduced to just
    ''' an extension is prefixed with ticks, so "#.jpg" becomes "&lt;ticks&gt;.jpg". The file is
    ''' moved to the new name, but if the move fails the new name is still returned.
    ''' </summary>
    Public Function ReNameFile(ByVal strPath As String, ByVal strFileName As String) As String
        Dim s As String = strFileName
        Dim ca() As Char = s.ToCharArray()

        For i As Integer = ca.Length - 1 To 0 Step -1
            If IsUnicode(ca(i)) Then
                s = s.Replace(ca(i), "")
            ElseIf ca(i) = "#" Or ca(i) = "%" Then
                s = s.Replace(ca(i), "")
            End If
        Next
        If s.StartsWith(" ") Then
            s = s.TrimStart()
        End If
        ' A leading dot is removed only while another dot remains past index 1, so ".a.jpg"
        ' becomes "a.jpg". ".jpg" is left for the ticks prefix.
        While s.StartsWith(".") And s.LastIndexOf(".") > 1
            s = s.Substring(1)

        End While
        If s.StartsWith(".") Then
            s = DateTime.Now.Ticks.ToString() + s

        End If

        Try
            File.Move(strPath + strFileName, strPath + s)
        Catch ex As Exception
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Returns a new GUID plus the text from the last dot onward, so "archive.tar.gz" keeps ".gz".
    ''' With no dot, Substring(-1) throws and the result has no extension.
    ''' </summary>
    Public Function RandomizeFileName(ByVal strPath As String, ByVal strFileName As String) As String
        Dim ext As String
        Try
            ext = strFileName.Substring(strFileName.LastIndexOf("."))
        Catch ex As Exception
            ext = ""
        End Try
        Dim s As String = Guid.NewGuid.ToString()

        Return s + ext
    End Function

    ''' <summary>
    ''' One client is built per controller, using HTTPS, subdomain-style bucket addressing and up to
    ''' 20 connections. The key properties are read only at this first call.
    ''' </summary>
    Private Function GetQuery() As ThreeSharpQuery

        If query Is Nothing Then

            Dim config As New ThreeSharpConfig()
            config.AwsSecretAccessKey = AWS_SecretAccessKey
            config.AwsAccessKeyID = AWS_AccessKeyId
            config.ConnectionLimit = 20
            config.IsSecure = True
            config.Format = CallingFormat.SUBDOMAIN
            query = New ThreeSharpQuery(config)

        End If
        Return query
    End Function

    ''' <summary>
    ''' A HEAD listing of the bucket is sent first. A 307 answer supplies a Location to which the
    ''' key is appended, and the delete is sent there. Every exception is swallowed, so a failed
    ''' delete leaves the object in place without any sign to the caller.
    ''' </summary>
    Public Sub DeleteFromAWS(ByVal bucket As String, ByVal key As String)
        Dim odr As ObjectDeleteRequest = Nothing
        Dim bucketDeleteResponse As ObjectDeleteResponse = Nothing
        Try
            Dim redirectUrl As String = Nothing

            ' Determine if request will generate a redirect
            Dim bucketListRequest As BucketListRequest = New BucketListRequest(bucket)
            bucketListRequest.Method = "HEAD"
            Dim bucketListResponse As BucketListResponse = GetQuery().BucketList(bucketListRequest)
            bucketListResponse.DataStream.Close()
            If bucketListResponse.StatusCode = Net.HttpStatusCode.TemporaryRedirect Then
                redirectUrl = bucketListResponse.Headers("Location").ToString + key
            End If

            ' Issue delete request
            odr = New ObjectDeleteRequest(bucket, key)
            odr.RedirectUrl = redirectUrl
            bucketDeleteResponse = GetQuery().ObjectDelete(odr)

            bucketDeleteResponse.DataStream.Close()

        Catch ex As Exception
            If Not bucketDeleteResponse Is Nothing AndAlso bucketDeleteResponse.DataStream IsNot Nothing Then
                bucketDeleteResponse.DataStream.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Tests for the same set of characters that ReNameFile removes, so AddPhoto renames only when
    ''' the name would change. An empty string returns False.
    ''' </summary>
    Public Shared Function HasUnicodeCharacters(ByVal strString As String) As Boolean

        Dim ca() As Char = strString.ToCharArray()

        For i As Integer = 0 To ca.Length - 1
            If IsUnicode(ca(i)) Then
                Return True
            ElseIf ca(i) = "#" Or ca(i) = "%" Then
                Return True
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Asc gives the character's code in the system ANSI code page. Anything above 122 ('z') is
    ''' flagged, including '{', '|', '}' and '~'. So is any character whose code does not map back
    ''' through Chr, or for which Chr throws.
    ''' </summary>
    Private Shared Function IsUnicode(ByVal strCharacter As Char) As Boolean
        Dim ii As Integer = Asc(strCharacter)
        If ii > 122 Then
            Return True
        End If
        If ii < 0 Then
            Return True
        End If
        Try
            If Not Chr(ii) = strCharacter Then
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Removes only the characters that IsUnicode flags. Unlike ReNameFile it keeps '#' and '%' and
    ''' does not touch any file.
    ''' </summary>
    Public Shared Function ClearNonUnicodeCharacters(ByVal strString As String) As String
        Dim s As String = strString
        Dim ca() As Char = s.ToCharArray()

        For i As Integer = ca.Length - 1 To 0 Step -1

            If IsUnicode(ca(i)) Then
                s = s.Replace(ca(i), "")
            End If
        Next
        If s.StartsWith(" ") Then
            s = s.TrimStart()
        End If
        Return s
    End Function

    ''' <summary>
    ''' Returns the last installed encoder with MIME type "image/jpeg", or Nothing when there is
    ''' none. SaveJpeg looks it up again on every save.
    ''' </summary>
    Public Shared Function GetImageCodec() As ImageCodecInfo
        Dim jfi As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
        Dim dfi As ImageCodecInfo = Nothing
        For Each jf As ImageCodecInfo In jfi

            If jf.MimeType = "image/jpeg" Then
                dfi = jf
            End If
        Next jf
        Return dfi
    End Function
#End Region


End Class
