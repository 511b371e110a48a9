Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports System.Text
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RenteRen.UltraPhotoGallery.Base
Imports RenteRen.UltraPhotoGallery.MD5

''' <summary>
''' Upload endpoint that takes a request body, checks the user and album permission, then either
''' appends decoded bytes to a file in the album folder or registers that file as a photo.
''' </summary>
Public Class jUpload
    Inherits AspxPageBase
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' The Session query value is passed through MD5.DecryptString and parsed into the user id that
    ''' identifies the uploader.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' session management
        'Put user code to initialize the page here
        Dim intSessionKey As Integer = Utility.SafeParse(MD5.DecryptString(Request.QueryString("Session")))
        Dim objUser As DotNetNuke.Entities.Users.UserInfo = DotNetNuke.Entities.Users.UserController.GetUser(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings.PortalId, intSessionKey, True)
        ' Stored in HttpContext.Items("UserInfo") so code later in this request that reads that
        ' item finds the upload user.
        System.Web.HttpContext.Current.Items("UserInfo") = objUser
        Dim intAlbumId As Integer = Utility.SafeParse(Request.QueryString("AlbumId"))
        ' Stops without uploading when no user is found or the user or album id is negative.
        If objUser Is Nothing OrElse (objUser.UserID < 0 Or intAlbumId < 0) Then
            Exit Sub
        End If

        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(intAlbumId)
        ' Uploading requires Composing permission on the album.
        If objAlbumInfo Is Nothing OrElse Not AlbumController.HasPermission(objAlbumInfo, objUser, PermissionType.Composing) Then
            Exit Sub
        End If
        ' Settings come from this page's ModuleId, while the file system controller uses the
        ' album's ModuleId.
        Dim objSettings As Hashtable = (New DotNetNuke.Entities.Modules.ModuleController).GetModuleSettings(Me.ModuleId)
        Dim objFileSystemController As New FileSystemController(Me.CurrentPortalSettings, objAlbumInfo.ModuleId)
        Dim strWaterMarkImage As String = CStr(objSettings(UPGSettingKey_String.WatermarkImage.ToString))
        If strWaterMarkImage <> "" Then
            Dim strServerPath As String = CStr(objSettings(UPGSettingKey_String.ServerPath.ToString))
            ' Watermark path example: "C:\Portals\0\" + "Gallery\Wm" (slashes turned into
            ' backslashes) + "\" + "logo.png".
            objFileSystemController.WaterMark = Me.PortalSettings.HomeDirectoryMapPath & strServerPath.Replace("/", "\") & "\" & strWaterMarkImage
            objFileSystemController.WMPosition = CStr(objSettings(UPGSettingKey_String.WatermarkPosition.ToString))
        End If
        Dim strServerPath_Left As String = Me.CurrentPortalSettings.HomeDirectoryMapPath & objAlbumInfo.ServerPath
        Try
            Dim oStreamReader As StreamReader = New StreamReader(Me.Page.Request.InputStream, System.Text.Encoding.GetEncoding("UTF-8"))
            Dim uploadPackage As filepackage
            Dim bytes As Integer = 0
            Dim filename As String = ""
            Dim originalfile As String = ""

            Dim byBuffer() As Byte
            ' The body holds 348 bytes of base64 original name, 56 bytes of base64 stored name,
            ' then base64 file data; a body of exactly 408 bytes takes the finishing path, which
            ' appends nothing and registers the file built from earlier requests.
            If (Me.Page.Request.InputStream.Length = 408) Then
                ReDim uploadPackage.originalfile(347)
                ReDim uploadPackage.filename(55)
                bytes = Me.Request.InputStream.Read(uploadPackage.originalfile, 0, 348)
                bytes = Me.Request.InputStream.Read(uploadPackage.filename, 0, 56)
                filename = New String(base64Decode(System.Text.Encoding.UTF8.GetString(uploadPackage.filename)))
                originalfile = New String(base64Decode(System.Text.Encoding.UTF8.GetString(uploadPackage.originalfile)))
                ' Nul padding in the fixed-size name field becomes spaces and is then trimmed
                ' away.
                originalfile = originalfile.Replace(Chr(0), " "c).Trim
                ' GetFileName drops any directory part and the user id is prefixed, e.g. user 12
                ' and "pic.jpg" give "<album folder>\12.pic.jpg", so different users write to
                ' different files.
                filename = System.IO.Path.Combine(strServerPath_Left, objUser.UserID.ToString & "." & System.IO.Path.GetFileName(filename))
                Dim newItemId As Integer = PhotoController.Add(objFileSystemController, objAlbumInfo, New FileInfo(filename), objUser)
                ' The title becomes the original name without path or extension, e.g.
                ' "C:\My\Beach.jpg" gives "Beach", and the description is set to a single space.
                If originalfile <> "" Then

                    ' Clean up the Title
                    Dim p As PhotoInfo = PhotoController.Get(newItemId)
                    p.Title = Path.GetFileNameWithoutExtension(originalfile)
                    p.Description = " "
                    PhotoController.QuickUpdate(p)
                End If

                ' Leaves before "OK" is written, so the finishing request gets no "OK" text.
                Exit Sub
            Else
                ReDim uploadPackage.originalfile(347)
                ReDim uploadPackage.filename(55)
                ' The data part is whatever follows the two headers, e.g. a 1,404-byte body gives
                ' 1,404 − 56 − 348 = 1,000 bytes.
                ReDim uploadPackage.package(CInt(Me.Request.InputStream.Length - 56 - 348) - 1)

                bytes = Me.Request.InputStream.Read(uploadPackage.originalfile, 0, 348)
                bytes = Me.Request.InputStream.Read(uploadPackage.filename, 0, 56)
                bytes = Me.Request.InputStream.Read(uploadPackage.package, 0, CInt(Me.Request.InputStream.Length - 56 - 348))
            End If

            filename = New String(base64Decode(System.Text.Encoding.UTF8.GetString(uploadPackage.filename)))
            originalfile = New String(base64Decode(System.Text.Encoding.UTF8.GetString(uploadPackage.originalfile)))
            originalfile = originalfile.Replace(Chr(0), " "c).Trim


            Dim oStream As FileStream = Nothing
            filename = System.IO.Path.Combine(strServerPath_Left, objUser.UserID.ToString & "." & System.IO.Path.GetFileName(filename))
            ' The data is dropped when the media type derived from the file name is not supported
            ' for the album's module.
            If Not PhotoController.IsSupportedMedia(Utility.GetMediaType(filename), objAlbumInfo.ModuleId) Then Exit Sub

            If Not File.Exists(filename) Then
                oStream = File.Create(filename)
            Else
                oStream = File.OpenWrite(filename)
            End If

            Try
                ' Seeking to the end makes each request append its data, so requests must arrive
                ' in file order.
                oStream.Position = oStream.Length 'Tack file on to existing file.
                byBuffer = base64b(System.Text.Encoding.UTF8.GetString(uploadPackage.package))
                oStream.Write(byBuffer, 0, byBuffer.Length) 'write it to the file


                oStream.Flush()
            Finally
                oStream.Close()
            End Try

            ' "OK" tells the client the data was stored, and CompleteRequest skips the rest of the
            ' pipeline.
            Me.Response.Write("OK")
            Me.Response.Flush()
            System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
        Catch ex As Exception
            Me.Response.Write(ex.Message)
            Me.Response.Flush()
            System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
        End Try

    End Sub

    ''' <summary>
    ''' Decodes base64 text to bytes, then those bytes as UTF-8 into a char array; any error is
    ''' rethrown as a plain Exception whose message starts with "Error in base64Decode".
    ''' </summary>
    Public Function base64Decode(ByVal data As String) As Char()
        Try
            Dim encoder As New System.Text.UTF8Encoding()
            Dim todecode_byte() As Byte
            Dim utf8Decode As System.Text.Decoder = encoder.GetDecoder()
            todecode_byte = Convert.FromBase64String(data)
            Dim charCount As Integer = utf8Decode.GetCharCount(todecode_byte, 0, todecode_byte.Length)
            ' The array is sized to the exact char count, so an empty input gives charCount 0 and
            ' a zero-length array.
            Dim decoded_char(charCount - 1) As Char
            utf8Decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0)
            Return decoded_char
        Catch e As Exception
            Throw New Exception("Error in base64Decode" & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw bytes of the base64 text; Convert.FromBase64String throws FormatException on
    ''' text that is not valid base64.
    ''' </summary>
    Public Function base64b(ByVal data As String) As Byte()
        Dim encoder As New System.Text.UTF8Encoding()
        Dim todecode_byte() As Byte
        Dim utf8Decode As System.Text.Decoder = encoder.GetDecoder()
        todecode_byte = Convert.FromBase64String(data)
        Return todecode_byte
    End Function

    ''' <summary>
    ''' Holds the three byte buffers of a request body in the order they are read: original name,
    ''' stored name, file data.
    ''' </summary>
    Private Structure filepackage
        Public originalfile() As Byte
        Public filename() As Byte
        Public package() As Byte
    End Structure

End Class
