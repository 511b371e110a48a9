Option Strict Off

Imports System
Imports System.IO
Imports System.Xml
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Entities
Imports System.Web
Imports System.Net
Imports DotNetNuke.Common.Utilities
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports DotNetNuke.Services

''' <summary>
''' Shared helpers for a DotNetNuke media gallery module: portal folder and file upkeep that keeps
''' DNN's folder and file records in step with the disk, uploads with a permission-granting retry,
''' text and XML file I/O, HTTP download, media-type checks by extension, tolerant parsers, role and
''' user lookups, and money, size and date formatting. Most path helpers start from the current
''' portal's HomeDirectoryMapPath and cut the portal-relative folder path off the front of a
''' physical path, so callers must pass paths that lie under that directory. State that outlives a
''' call sits in shared members and the DNN data cache: a user table under "CachedUser", the parsed
''' defaults XML, and the module id and price that GetItemPrice compares against. Many methods
''' swallow exceptions and answer with a sentinel such as Nothing, "" or -1, so callers must test
''' for those values rather than catch errors.
''' </summary>
Public Class Utility
    Public Shared Sub EnsureDirectory(ByVal strPath As String)
        ' Both slash styles are accepted, but everything below works with backslashes, so the path
        ' is normalised first and a single trailing backslash is dropped.
        strPath = strPath.Replace("/", "\")

        Dim bHasTail As Boolean = strPath.EndsWith("\")
        If bHasTail Then strPath = strPath.Substring(0, strPath.Length - 1)

        Dim portalSettings As Entities.Portals.PortalSettings
        ' Outside a request with a current portal there is nothing to resolve the home directory
        ' against, so the method returns without creating anything.
        Try
            portalSettings = Entities.Portals.PortalController.GetCurrentPortalSettings()
        Catch ex As Exception
            Return
        End Try
        ' Home Directory MapPath
        Dim homeDirectoryMapPath As String = portalSettings.HomeDirectoryMapPath
        ' strPath must begin with HomeDirectoryMapPath. For example, if that is
        ' "D:\Site\Portals\0\" and strPath is "D:\Site\Portals\0\Gallery\A\B", the relative part
        ' is "Gallery\A\B".
        Dim homeDirectory As String = strPath.Substring(homeDirectoryMapPath.Length)
        ' Recursion runs on the parent before this folder is created, so ancestors are made from
        ' the top down: "Gallery\A\B" calls for "Gallery\A", which calls for "Gallery", which has
        ' no backslash and ends the recursion.
        If homeDirectory.IndexOf("\") > 0 Then
            ' UMG folder don't have parent.
            EnsureDirectory(homeDirectoryMapPath & homeDirectory.Substring(0, homeDirectory.LastIndexOf("\")))
        End If

        If IO.Directory.Exists(strPath) = False Then
            ' Create the folder.
            If strPath.EndsWith("\") Then strPath = strPath.Substring(0, strPath.Length - 1)
            ' AddFolder takes the parent with its trailing backslash plus the bare folder name, so
            ' the path is split at the last backslash into those two parts.
            Dim strParent As String = strPath.Substring(0, strPath.LastIndexOf("\") + 1)
            Dim strFolder As String = strPath.Substring(strPath.LastIndexOf("\") + 1)

            ' Going through FileSystemUtils rather than Directory.CreateDirectory also registers
            ' the folder with the portal, which FolderController.GetFolder relies on in DeleteFile
            ' and SafeUpload.
            FileSystemUtils.AddFolder(portalSettings, strParent, strFolder)
        End If
    End Sub

    ''' <summary>
    ''' Removes a folder's portal record and then its physical tree; every failure is swallowed, so
    ''' the caller gets no signal when nothing was deleted.
    ''' </summary>
    Public Shared Sub DeleteDirectory(ByVal strPath As String)
        Try
            ' Delete the original directory.
            Dim homeDirectory As String = ""
            Dim portalSettings As Entities.Portals.PortalSettings = Entities.Portals.PortalController.GetCurrentPortalSettings()
            ' Home Directory MapPath
            Dim homeDirectoryMapPath As String = portalSettings.HomeDirectoryMapPath
            ' A colon past the first character, as after a drive letter, marks a physical path,
            ' which is cut down to its portal-relative part; any other input is taken as already
            ' relative.
            If strPath.IndexOf(":") > 0 Then
                homeDirectory = strPath.Substring(homeDirectoryMapPath.Length)
            Else
                homeDirectory = strPath
            End If
            ' The trailing "/" is added before backslashes are converted, so "Gallery\A" ends up
            ' as "Gallery/A/", the folder-path form passed to DeleteFolder.
            If homeDirectory.EndsWith("/") = False Then homeDirectory &= "/"
            homeDirectory = homeDirectory.Replace("\", "/")
            Dim objFolderController As New Services.FileSystem.FolderController
            ' The folder record is removed before the disk contents, and the recursive delete
            ' below then removes every file and subfolder under the physical path.
            objFolderController.DeleteFolder(portalSettings.PortalId, homeDirectory)
            ' Delete all files
            If IO.Directory.Exists(homeDirectoryMapPath & homeDirectory) Then
                IO.Directory.Delete(homeDirectoryMapPath & homeDirectory, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resolves strPath exactly as DeleteDirectory does, then removes both the file's portal record
    ''' and the file on disk, swallowing any error.
    ''' </summary>
    Public Shared Sub DeleteFile(ByVal strPath As String, ByVal strFileName As String)
        Try
            ' Delete the original file.
            Dim homeDirectory As String = ""
            Dim portalSettings As Entities.Portals.PortalSettings = Entities.Portals.PortalController.GetCurrentPortalSettings()
            ' Home Directory MapPath
            Dim homeDirectoryMapPath As String = portalSettings.HomeDirectoryMapPath
            If strPath.IndexOf(":") > 0 Then
                homeDirectory = strPath.Substring(homeDirectoryMapPath.Length)
            Else
                homeDirectory = strPath
            End If
            If homeDirectory.EndsWith("/") = False Then homeDirectory &= "/"
            homeDirectory = homeDirectory.Replace("\", "/")
            Dim objFileController As New Services.FileSystem.FileController
            Dim objFolderController As New Services.FileSystem.FolderController
            ' The Finally makes the physical delete run even when the folder lookup or record
            ' deletion throws; when no folder record exists, only the disk file is removed.
            Try
                Dim folder As Services.FileSystem.FolderInfo = objFolderController.GetFolder(portalSettings.PortalId, homeDirectory)
                If Not folder Is Nothing Then objFileController.DeleteFile(portalSettings.PortalId, strFileName, folder.FolderID, True)
            Finally
                ' Delete all files
                If IO.File.Exists(homeDirectoryMapPath & homeDirectory & strFileName) Then
                    IO.File.Delete(homeDirectoryMapPath & homeDirectory & strFileName)
                End If
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' UploadFile answers with an empty string on success and a message otherwise. When that
    ''' message is the localized insufficient-folder-permission text, this grants the WRITE
    ''' permission to the portal's registered role on the folder and uploads once more.
    ''' </summary>
    Public Shared Function SafeUpload(ByVal portalId As Integer, ByVal strPath As String, ByVal stream As HttpPostedFile, ByVal unzip As Boolean) As String
        Dim strRelPath As String = strPath.Replace("\", "/")
        If strRelPath.EndsWith("/") Then strRelPath = strRelPath.Substring(0, strRelPath.Length - 1)

        Dim portalSettings As Entities.Portals.PortalSettings = Entities.Portals.PortalController.GetCurrentPortalSettings()
        Dim homeDirectoryMapPath As String = portalSettings.HomeDirectoryMapPath
        ' strPath must start with HomeDirectoryMapPath; the remainder, with forward slashes and no
        ' trailing slash, is the folder path used for the message text and the folder lookup.
        Dim homeDirectory As String = strRelPath.Substring(homeDirectoryMapPath.Length)

        Dim rContent As String = FileSystemUtils.UploadFile(strPath, stream, unzip)
        ' If Return result is "" everthing's OK.
        If rContent <> "" Then
            ' The exception message will different with cultures.
            Dim strInsufficientFolderPermission As String
            Try
                ' The expected message is built from the current culture's resource string and the
                ' folder path with a "/" added. If the resource lookup throws, a placeholder is
                ' used, which keeps the retry branch from matching.
                strInsufficientFolderPermission = String.Format(Services.Localization.Localization.GetString("InsufficientFolderPermission"), homeDirectory & "/")
            Catch ex As System.Exception
                strInsufficientFolderPermission = "ResourceNotAvailable"
            End Try
            ' Maybe caused by No Permission, try manual solution.
            If rContent.IndexOf(strInsufficientFolderPermission) > 0 Then
                Dim objFolderController As New Services.FileSystem.FolderController
                Dim folder As Services.FileSystem.FolderInfo = objFolderController.GetFolder(portalId, homeDirectory)
                If folder Is Nothing Then
                    ' Without a folder record there is no FolderID to attach a permission to, so
                    ' the first upload message is returned unchanged.
                    Return rContent
                End If
                ' Give permission.
                Dim moduleInfo As New Security.Permissions.PermissionController
                Dim arrPermissions As ArrayList = moduleInfo.GetPermissionByCodeAndKey("SYSTEM_FOLDER", "WRITE")
                Dim intPermission As Integer = 0
                If arrPermissions.Count > 0 Then intPermission = CType(arrPermissions(0), Security.Permissions.PermissionInfo).PermissionID
                ' Only the first matching permission's id is used; when none is found the original
                ' message is returned without a retry.
                If intPermission <= 0 Then Return rContent

                Dim FolderPermission As New Security.Permissions.FolderPermissionController
                Dim FolderPermissionInfo As New Security.Permissions.FolderPermissionInfo
                FolderPermissionInfo.PermissionID = intPermission
                FolderPermissionInfo.FolderID = folder.FolderID
                FolderPermissionInfo.FolderPath = homeDirectory
                FolderPermissionInfo.RoleID = portalSettings.RegisteredRoleId ' All user group.
                FolderPermissionInfo.RoleName = portalSettings.RegisteredRoleName
                FolderPermissionInfo.AllowAccess = True
                Try
                    ' Any failure to add the permission is ignored, and the upload is still
                    ' retried with whatever permissions the folder already has.
                    FolderPermission.AddFolderPermission(FolderPermissionInfo)
                Catch ex As Exception
                End Try
                ' Both folder caches for the portal are cleared so that the retried upload reads
                ' the new permission rather than cached data.
                Common.Utilities.DataCache.RemoveCache(String.Format("Folders{0}", portalId))
                Common.Utilities.DataCache.RemoveCache(String.Format("FolderPermissions{0}", portalId))
                ' After working, try Upload again.
                Return FileSystemUtils.UploadFile(strPath.Replace("/", "\"), stream, unzip)
            End If
        End If
        Return rContent
    End Function

    ''' <summary>
    ''' Reads a whole file into an XmlDocument, answering Nothing for a missing, locked or malformed
    ''' file instead of throwing.
    ''' </summary>
    Public Shared Function ReadXML(ByVal strPath As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the file are not fetched
        ' while loading.
        xmlDoc.XmlResolver = Nothing
        Dim stmFile As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            stmFile = File.Open(strPath, FileMode.Open)
            sr = New StreamReader(stmFile)
            xmlDoc.LoadXml(sr.ReadToEnd)
        Catch ex As Exception
            xmlDoc = Nothing
        Finally
            ' The reader is closed before the stream it wraps; the later stream Close only matters
            ' when the reader was never created.
            If Not sr Is Nothing Then sr.Close()
            If Not stmFile Is Nothing Then stmFile.Close()
        End Try
        Return xmlDoc
    End Function

    ''' <summary>
    ''' Loads from any path or URL that XmlDocument.Load accepts and gives Nothing on any failure,
    ''' so a caller cannot tell an unreachable source from bad XML.
    ''' </summary>
    Public Shared Function ReadInternetXML(ByVal strPath As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.Load(strPath)
        Catch ex As Exception
            xmlDoc = Nothing
        Finally
            ' Here will hold the connection...
        End Try
        Return xmlDoc
    End Function

    ''' <summary>
    ''' A read failure and an empty file both yield "", so callers cannot tell them apart.
    ''' </summary>
    Public Shared Function ReadText(ByVal strPath As String) As String
        Dim strContent As String = ""
        Dim stmFile As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            stmFile = File.Open(strPath, FileMode.Open)
            sr = New StreamReader(stmFile)
            strContent = sr.ReadToEnd
        Catch ex As Exception
            strContent = ""
        Finally
            If Not sr Is Nothing Then sr.Close()
            If Not stmFile Is Nothing Then stmFile.Close()
        End Try
        Return strContent
    End Function

    ''' <summary>
    ''' FileMode.Create makes a new file or truncates an existing one, so the file holds exactly
    ''' strValue afterwards. Errors are rethrown to the caller.
    ''' </summary>
    Public Shared Sub WriteText(ByVal strPath As String, ByVal strValue As String)
        Dim stmFile As FileStream = Nothing
        Dim sw As StreamWriter = Nothing
        Try
            stmFile = File.Open(strPath, FileMode.Create)
            sw = New StreamWriter(stmFile)
            sw.Write(strValue)
        Catch ex As Exception
            Throw
        Finally
            ' Closing the writer flushes its buffered text; it has to happen before the underlying
            ' stream is closed or the tail of the text could be lost.
            If Not sw Is Nothing Then sw.Close()
            If Not stmFile Is Nothing Then stmFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the document's InnerXml, its markup as one string with no added indentation, into a
    ''' new or truncated file, rethrowing any error.
    ''' </summary>
    Public Shared Sub WriteXml(ByVal strPath As String, ByVal xmlDoc As XmlDocument)
        Dim stmFile As FileStream = Nothing
        Dim sw As StreamWriter = Nothing
        Try
            stmFile = File.Open(strPath, FileMode.Create)
            sw = New StreamWriter(stmFile)
            sw.Write(xmlDoc.InnerXml)
        Catch ex As Exception
            Throw
        Finally
            If Not sw Is Nothing Then sw.Close()
            If Not stmFile Is Nothing Then stmFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the whole response body into memory and returns it rewound to position 0, so the
    ''' caller reads from the start and owns the returned stream; any failure yields Nothing.
    ''' </summary>
    Public Shared Function GetUrlStream(ByVal strUrl As String) As Stream
        Dim retStream As Stream
        Dim myReadStream As Stream = Nothing
        Dim httpResp As System.Net.HttpWebResponse = Nothing
        Try
            Dim httpReq As System.Net.HttpWebRequest
            httpReq = DirectCast(System.Net.WebRequest.Create(strUrl), System.Net.HttpWebRequest)
            httpResp = DirectCast(httpReq.GetResponse(), System.Net.HttpWebResponse)
            myReadStream = httpResp.GetResponseStream()

            Dim n As Integer = 1024
            ' A VB array bound is the upper index, so this buffer holds 1025 bytes; Read reports
            ' how many bytes it filled and the loop stops when it returns 0.
            Dim buffer(n) As Byte
            Dim msReturn As New MemoryStream()

            While True
                n = myReadStream.Read(buffer, 0, buffer.Length)

                If n > 0 Then
                    msReturn.Write(buffer, 0, n)
                Else
                    Exit While
                End If
            End While
            httpResp.Close()
            msReturn.Position = 0
            retStream = msReturn
        Catch ex As Exception
            ' A WebException can carry an error response with its own open connection, which is
            ' closed here before Nothing is returned.
            If TypeOf ex Is WebException AndAlso Not DirectCast(ex, WebException).Response Is Nothing Then DirectCast(ex, WebException).Response.Close()
            retStream = Nothing
        Finally
            If Not myReadStream Is Nothing Then myReadStream.Close()
            If Not httpResp Is Nothing Then httpResp.Close()
        End Try
        Return retStream
    End Function

    ''' <summary>
    ''' Relies on HttpContext.Current, so it only works while a web request is being served.
    ''' </summary>
    Shared Function UrlEncode(ByVal InputString As String) As String
        Return System.Web.HttpContext.Current.Server.UrlEncode(InputString)
    End Function

    ''' <summary>
    ''' Percent-codes angle brackets and both quote characters, then turns CRLF into a break tag.
    ''' The tag is inserted after the bracket replacements, so it survives: "a&lt;b" followed by
    ''' CRLF and "c" becomes "a%3cb&lt;br /&gt;c". Nothing gives "".
    ''' </summary>
    Public Shared Function HandleHtmlTokens(ByVal strDescription As String) As String
        If strDescription Is Nothing Then Return ""
        Return strDescription.Replace("<", "%3c").Replace(">", "%3e").Replace("""", "%22").Replace("'", "%27").Replace(vbCrLf, "<br />")
    End Function

    ''' <summary>
    ''' Classification goes by file extension only; the first matching group wins, and anything
    ''' outside them is Unknown.
    ''' </summary>
    Public Shared Function GetMediaType(ByVal strFileName As String) As MediaType
        If IsSupportedImage(strFileName) Then Return MediaType.Image
        If IsSupportedVideo(strFileName) Then Return MediaType.Video
        If IsSupportedAudio(strFileName) Then Return MediaType.Audio
        If IsSupportedFlash(strFileName) Then Return MediaType.Flash
        Return MediaType.Unknown
    End Function

    ' Return External video.
    Public Shared Function GetURLMediaType(ByVal strURL As String) As MediaType
        ' A YouTube watch address is checked only when its extension matched none of the known
        ' types.
        Dim mt As MediaType = GetMediaType(strURL)
        If mt = MediaType.Unknown Then
            If IsYoutubeURL(strURL) Then
                mt = MediaType.Video
            End If
        End If
        Return mt
    End Function

    ' Is supported Image type: jpg; jpeg; png; gif; bmp; tif;
    Public Shared Function IsSupportedImage(ByVal strFileName As String) As Boolean
        Dim strExtensionName As String = System.IO.Path.GetExtension(strFileName).ToLower
        If strExtensionName = ".jpg" Or strExtensionName = ".jpeg" Or strExtensionName = ".png" Or _
        strExtensionName = ".gif" Or strExtensionName = ".bmp" Or strExtensionName = ".tif" Then
            Return True
        End If
        Return False
    End Function

    ' Is left youtube URL;
    Public Shared Function IsYoutubeURL(ByVal strURL As String) As Boolean
        strURL = strURL.ToLower
        If strURL.StartsWith("http://") And strURL.IndexOf("youtube.com/watch?v=") > 0 Then
            Return True
        End If
        Return False
    End Function

    ' Is supported Video type: asf; avi; m4v; mov; mp4; mpe; mpeg; mpg; vob;.
    Public Shared Function IsSupportedVideo(ByVal strFileName As String) As Boolean
        Dim strExtensionName As String = System.IO.Path.GetExtension(strFileName).ToLower
        If strExtensionName = ".mp4" Or strExtensionName = ".flv" Then Return True
        ' The list is turned into ",.3g2,.3gp,...,.vob," so that searching for the extension
        ' wrapped in commas, such as ",.avi,", matches whole entries only; a file with no
        ' extension searches for ",," and is rejected.
        Dim strSupported As String = ("," & "*.3g2, *.3gp, *.asf, *.avi, *.m4v, *.mov, *.mpe, *.mpeg, *.mpg, *.rm, *.rmvb, *.wm, *.wmv, *.vob".Replace(" ", "").Replace("*", "") & ",")
        If strSupported.IndexOf("," & strExtensionName & ",") >= 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Accepts only the two extensions that IsSupportedVideo checks first, a narrower test than
    ''' IsSupportedVideo.
    ''' </summary>
    Public Shared Function IsSupportedVideoEX(ByVal strFileName As String) As Boolean
        Dim strExtensionName As String = System.IO.Path.GetExtension(strFileName).ToLower
        If strExtensionName = ".mp4" Or strExtensionName = ".flv" Then Return True
        Return False
    End Function
    ' Is supported Audio type: mp3.
    Public Shared Function IsSupportedAudio(ByVal strFileName As String) As Boolean
        Dim strExtensionName As String = System.IO.Path.GetExtension(strFileName).ToLower
        If strExtensionName = ".mp3" Then
            Return True
        End If
        Return False
    End Function

    ' Is supported Flash type: swf.
    Public Shared Function IsSupportedFlash(ByVal strFileName As String) As Boolean
        Dim strExtensionName As String = System.IO.Path.GetExtension(strFileName).ToLower
        If strExtensionName = ".swf" Then
            Return True
        End If
        Return False
    End Function

    ' Check the file whether can be parse by SImageHandler
    Public Shared Function IsFlashSupported(ByVal strFileName As String) As Boolean
        ' An extension match is tried first; the suffix tests below also accept names whose last
        ' letters spell a type with no dot, so "imagepng" returns True.
        Dim strExtensionName As String = System.IO.Path.GetExtension(strFileName).ToLower
        If strExtensionName = ".jpg" Or strExtensionName = ".jpeg" Or strExtensionName = ".jpe" Or strExtensionName = ".gif" _
        Or strExtensionName = ".png" Then
            Return True
        End If

        ' .png .gif .jpeg .jpg .jpe
        strFileName = strFileName.ToLower
        If strFileName.EndsWith("png") Then
            Return True
        ElseIf strFileName.EndsWith("gif") Then
            Return True
        ElseIf strFileName.EndsWith("jpeg") Then
            Return True
        ElseIf strFileName.EndsWith("jpe") Then
            Return True
        ElseIf strFileName.EndsWith("jpg") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only the last path segment is compared, and the named checks are case-sensitive, so "Cache"
    ''' matches but "cache" does not. A path that GetFileName rejects gives False.
    ''' </summary>
    Public Shared Function IsUMGFolder(ByVal strFolderName As String) As Boolean
        Try
            strFolderName = System.IO.Path.GetFileName(strFolderName)
        Catch
            Return False
        End Try
        If strFolderName = "thumbs" Or strFolderName = "mp3" Or strFolderName = "large" Or strFolderName = "tn" Or strFolderName = "Downloads" Or strFolderName = "Cache" Then
            Return True
        Else
            ' Any folder named as size (like 60x60 ) is considered as UMG hidden folder
            Dim strRegex As String = "\b\d+x\d+\b"
            Dim rgx As Regex = New Regex(strRegex)
            If rgx.IsMatch(strFolderName) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ' Safe Parse
    Public Shared Function SafeParse(ByVal strText As String) As Integer
        Try
            Return Integer.Parse(strText)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ' Safe to decimal.
    Public Shared Function SafeToDecimal(ByVal strText As String) As Decimal
        ' Parsing follows the current thread culture; failure gives -1, as SafeParse does.
        Try
            Return Decimal.Parse(strText)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ' Safe to Integer.
    Public Shared Function SafeToInt(ByVal strText As String) As Integer
        Try
            Return Integer.Parse(strText)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ' Safe to String.
    Public Shared Function SafeToString(ByVal objText As Object) As String
        ' Nothing has no ToString, so a Nothing argument lands in the Catch and gives "".
        Try
            Return objText.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ' Safe to Boolean.
    Public Shared Function SafeToBoolean(ByVal objText As Object) As Boolean
        ' Boolean.Parse accepts only "True" or "False" in any letter case with surrounding spaces;
        ' "1", "yes" or Nothing give False.
        Try
            Return Boolean.Parse(objText.ToString)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Safe to Date.
    Public Shared Function SafeToDate(ByVal objText As Object) As DateTime
        ' On failure the method returns Nothing, which for a DateTime is DateTime.MinValue;
        ' parsing follows the current thread culture.
        Try
            Return DateTime.Parse(objText.ToString)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' Import from UMG 
    Public Shared Function IsInRole(ByVal userId As Integer, ByVal strRoles As String, ByVal portalId As Integer) As Boolean
        If userId < 0 Then
            If ("," & strRoles & ",").IndexOf(",All Users,") >= 0 Then
                Return True
            Else
                Return False
            End If
        Else
            ' get user info
            Dim myRoles() As String = New DotNetNuke.Security.Roles.RoleController().GetRolesByUser(userId, portalId)
            For i As Integer = 0 To myRoles.Length - 1
                ' Wrapping both sides in commas makes each check a whole-name match, so a role
                ' "Admin" is not found inside "Administrators".
                If ("," & strRoles & ",").IndexOf("," & myRoles(i) & ",") >= 0 Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ' Get user name by user id.
    Public Shared Function GetUserName(ByVal userId As Integer, ByVal portalId As Integer) As String
        Return GetUserName(userId, portalId, "")
    End Function

    ' Get user name by user id and provide default value if it doesn't existed.
    Public Shared Function GetUserName(ByVal userId As Integer, ByVal portalId As Integer, ByVal unExistedName As String) As String
        Dim user As Entities.Users.UserInfo = GetCachedUser(userId, portalId)
        If Not user Is Nothing Then Return user.DisplayName
        Return unExistedName
    End Function

    ' Get user information from cache firstly.
    Public Shared Function GetCachedUser(ByVal userId As Integer, ByVal portalId As Integer) As Entities.Users.UserInfo
        Dim cachedUser As Collections.Hashtable
        If DataCache.GetCache("CachedUser") Is Nothing Then
            cachedUser = New Collections.Hashtable
        Else
            cachedUser = CType(DataCache.GetCache("CachedUser"), Collections.Hashtable)
        End If
        Dim key As String = userId.ToString
        Dim user As Entities.Users.UserInfo
        ' The lock covers the check, the add and the cache write, so two requests sharing the same
        ' table cannot add the same key twice.
        SyncLock cachedUser
            If cachedUser.Contains(key) Then
                user = DirectCast(cachedUser(key), Entities.Users.UserInfo)
            Else
                user = New Entities.Users.UserController().GetUser(portalId, userId)
                cachedUser.Add(key, user)
                DataCache.SetCache("CachedUser", cachedUser)
            End If
        End SyncLock
        Return user
    End Function

    ' Copy from DNN /API/RoleController.vb
    Public Shared Sub GetUserRoleArray(ByVal userInfo As Entities.Users.UserInfo, ByVal portalId As Integer, ByVal moduleId As Integer, ByVal includeUserName As Boolean, ByRef nameArray As String())
        ' A user id of zero or below gets the two anonymous role names, and a superuser gets only
        ' "SuperUser"; only other users have their portal roles fetched.
        If userInfo.UserID <= 0 Then
            ReDim nameArray(1)
            nameArray(0) = "All Users"
            nameArray(1) = "Unauthenticated Users"
        ElseIf userInfo.IsSuperUser Then
            ReDim nameArray(0)
            nameArray(0) = "SuperUser"
        Else
            nameArray = New DotNetNuke.Security.Roles.RoleController().GetRolesByUser(userInfo.UserID, portalId)
            ' This will actived personal Album.
            ' After observation, I find many problems for this including permission and vewing.
            If includeUserName Then
                ' ReDim takes the upper bound, so bounding by the current Length adds exactly one
                ' slot: three roles grow to four entries and the username goes at index 3.
                ReDim Preserve nameArray(nameArray.Length)
                nameArray(nameArray.Length - 1) = userInfo.Username
            ElseIf AlbumController.IsAlbumOwner(moduleId, userInfo.UserID) Then
                ReDim Preserve nameArray(nameArray.Length)
                nameArray(nameArray.Length - 1) = userInfo.Username
            End If
        End If
    End Sub

    ' /n will make flash process to /r.
    Public Shared Function ProcessFlashText(ByVal strText As String) As String
        ' The two-character line break is replaced before the lone carriage return; in the other
        ' order a CRLF would become a break tag followed by a stray line feed. Lone line feeds are
        ' left as they are.
        strText = strText.Replace("[.]", ".")
        strText = strText.Replace(vbCrLf, "<br>")
        strText = strText.Replace(vbCr, "<br>")
        Return strText
    End Function

    ''' <summary>
    ''' Shared by all requests in the process, and compared against the module of the album being
    ''' priced in GetItemPrice.
    ''' </summary>
    Private Shared previousModuleId As Integer
    Private Shared previousPrice As Decimal
    ''' <summary>
    ''' Price is found through the photo's album to the module's "Price" setting. A missing photo or
    ''' setting gives 0, and a value that does not parse gives -1 through SafeToDecimal.
    ''' </summary>
    Public Shared Function GetItemPrice(ByVal photoId As Integer) As Decimal
        Dim myPhoto As PhotoInfo = PhotoController.Get(photoId)
        If myPhoto Is Nothing Then Return 0

        Dim alb As AlbumInfo = AlbumController.Get(myPhoto.AlbumId)
        Dim moduleId As Integer = alb.ModuleId
        ' Get previous cached price.
        If moduleId = previousModuleId Then
            Return previousPrice
        End If

        Dim moduleSetting As Collections.Hashtable = New Entities.Modules.ModuleController().GetModuleSettings(moduleId)
        If Not moduleSetting.Contains("Price") Then
            Return 0
        Else
            Return SafeToDecimal(CType(moduleSetting("Price"), String))
        End If
    End Function

    ''' <summary>
    ''' Known codes are formatted with their culture's currency pattern, so 12.5 with "USD" and
    ''' showCurrencyCode True gives "$12.50 USD". An unknown code returns two decimals followed by
    ''' the code, such as "12.50 XYZ", whatever showCurrencyCode says.
    ''' </summary>
    Public Shared Function FormatMoney(ByVal money As Decimal, ByVal currency As String, ByVal showCurrencyCode As Boolean) As String
        Dim strCulture As String
        Dim strFormattedString As String = ""
        ' Select right culture by currency. First three letters are always the alpha ISO-4217 currency code.
        Select Case currency
            Case "USD"
                strCulture = "en-US"
            Case "EUR"
                strCulture = "en-IE"
            Case "CAD"
                strCulture = "en-CA"
            Case "GBP"
                strCulture = "en-GB"
            Case "JPY"
                strCulture = "ja-JP"
            Case "AUD"
                strCulture = "en-AU"
            Case "RMB"
                strCulture = "zh-CN"
            Case Else
                Return money.ToString("0.00") & " " & currency
        End Select

        If strCulture <> "" Then
            Dim myCulture As New System.Globalization.CultureInfo(strCulture)
            strFormattedString = money.ToString("C", myCulture)
        Else
            strFormattedString = money.ToString("0.00")
        End If

        If showCurrencyCode Then
            strFormattedString &= (" " & currency)
        End If

        Return strFormattedString
    End Function

    ''' <summary>
    ''' Fixing the culture keeps "." as the decimal separator with no grouping whatever the thread
    ''' culture, so 1234.5 gives "1234.50".
    ''' </summary>
    Public Shared Function FormatEnUsMoney(ByVal money As Decimal) As String
        Dim myCulture As New System.Globalization.CultureInfo("en-US")
        Return money.ToString("0.00", myCulture)
    End Function

    ''' <summary>The payment service's address: web.config appSettings "PayPalUrl", PayPal's own when unset.</summary>
    Public Shared ReadOnly Property PayPalUrl() As String
        Get
            Dim url As String = System.Configuration.ConfigurationManager.AppSettings("PayPalUrl")
            ' A missing appSettings key returns Nothing, which VB's string comparison treats as
            ' equal to "", so an unset key also falls back to the default address.
            If url = "" Then url = "https://www.paypal.com/cgi-bin/webscr"
            Return url
        End Get
    End Property

    ' Major version for 05.01.02 will get 5
    Public Shared ReadOnly Property dnnMajorVersion() As Integer
        Get
            ' The major part is the first dot-separated segment of the fixed string, and SafeParse
            ' turns "04" into 4.
            Dim majorVersion As String = "04.05.00".Split(".".ToCharArray)(0)
            Return SafeParse(majorVersion)
        End Get
    End Property

    ' Minor version for 05.01.02 will get 1
    Public Shared ReadOnly Property dnnMinorVersion() As Integer
        Get
            ' The minor part is the second segment, so "05" parses to 5.
            Dim minorVersion As String = "04.05.00".Split(".".ToCharArray)(1)
            Return SafeParse(minorVersion)
        End Get
    End Property


    ' Convert to KB from Size
    Public Shared Function ConvertToKB(ByVal intSize As Integer) As String
        Dim doubleSize As Double
        ' Sizes under 1024 are shown in bytes; 1536 gives "1.5 KB", 2097152 gives "2.0 MB", and
        ' exactly 1048576 is not above the limit, so it shows as "1024.0 KB".
        If intSize < 1024 Then
            Return intSize.ToString & " Byte"
        ElseIf intSize > 1048576 Then
            doubleSize = intSize / 1024 / 1024
            Return doubleSize.ToString("0.0") & " MB"
        Else
            doubleSize = intSize / 1024
            Return doubleSize.ToString("0.0") & " KB"
        End If
    End Function

    ' Friendly Show DateTime.
    Public Shared Function FriendlyDateTime(ByVal d As DateTime) As String
        ' Comparing short date strings puts both values on the same calendar day in the current
        ' culture, so today's values show a time and others a date.
        If d.ToShortDateString = DateTime.Now.ToShortDateString Then
            Return d.ToShortTimeString
        Else
            Return d.ToShortDateString
        End If
    End Function

    Public Shared Function IsURL(ByVal path As String) As Boolean
        If path <> "" And (path.ToLower.StartsWith("http://") Or path.ToLower.StartsWith("https://")) Then Return True
        If path.IndexOf("://") = 4 Or path.IndexOf("://") = 5 Then Return True
        Return False
    End Function

    ' xml file defaults cache, saved for use when UI needs it repeatedly.
    Shared xmlDefaults As XmlDocument

    ' Get UMG default value with certain key
    Public Shared Function GetUMGDefault(ByVal key As String) As String
        ' The defaults file is parsed once per process and kept in the shared field; if loading
        ' failed the field stays Nothing, and the next call tries again.
        If xmlDefaults Is Nothing Then
            xmlDefaults = Utility.ReadXML(HttpContext.Current.Server.MapPath("~/DesktopModules/UltraMediaGallery/UMGDefaults.xml"))
        End If
        Try
            ' The key is placed inside the XPath literal, so a key containing an apostrophe makes
            ' the query throw, which is caught and gives "", the same answer as for a missing
            ' property.
            Dim xnDefault As XmlNode = xmlDefaults.DocumentElement.SelectSingleNode("//Property[@name='" & key & "']")
            If Not xnDefault Is Nothing Then
                Return xnDefault.InnerText
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

End Class
