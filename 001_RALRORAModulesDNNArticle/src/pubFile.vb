' Streams a portal file to the current HTTP response, either as an attachment or inline.
' DownloadFile sets the headers and opens the content with GetFileStream according to where the
' file is stored. It then copies the content out in chunks through WriteStream. The script timeout
' is raised to its maximum for the transfer and put back afterwards, including when reading fails.
Imports System.IO
Imports System.Web
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Services

Public Module pubFile


    ''' <summary>
    ''' Returns False when objFile is Nothing or its file cannot be read.
    ''' </summary>
    Public Function DownloadFile(ByVal objFile As DotNetNuke.Services.FileSystem.FileInfo, ByVal ForceDownload As Boolean) As Boolean
        Dim blnSuccess As Boolean = False

        If Not objFile Is Nothing Then
            Dim strFileName As String = objFile.FileName

            ' Internet Explorer user agents containing "; MSIE " get a URL-encoded file name in
            ' the header; other browsers get the raw name.
            If HttpContext.Current.Request.UserAgent IsNot Nothing AndAlso HttpContext.Current.Request.UserAgent.IndexOf("; MSIE ") > 0 Then
                strFileName = HttpUtility.UrlEncode(strFileName)
            End If

            Dim objFolders As New DotNetNuke.Services.FileSystem.FolderController
            Dim objFolder As DotNetNuke.Services.FileSystem.FolderInfo = objFolders.GetFolder(objFile.PortalId, objFile.Folder, False)

            Dim intScriptTimeOut As Integer = HttpContext.Current.Server.ScriptTimeout
            ' The previous timeout is saved first so both the success and failure paths can
            ' restore it.
            HttpContext.Current.Server.ScriptTimeout = Integer.MaxValue

            With HttpContext.Current.Response
                .ClearContent()
                .ClearHeaders()
                If ForceDownload Then
                    .AppendHeader("content-disposition", "attachment; filename=""" & strFileName & """")
                Else
                    .AppendHeader("content-disposition", "inline; filename=""" & strFileName & """")
                End If
                ' Content-Length comes from the stored Size, not from the stream itself.
                .AppendHeader("Content-Length", objFile.Size.ToString)

                ' GetContentType is given the extension without its dot, so ".pdf" becomes "pdf".
                .ContentType = FileSystemUtils.GetContentType(objFile.Extension.Replace(".", ""))

                Dim objFileStream As Stream = Nothing

                Try
                    objFileStream = GetFileStream(objFile)
                    WriteStream(HttpContext.Current.Response, objFileStream)
                Catch exc As Exception
                    HttpContext.Current.Server.ScriptTimeout = intScriptTimeOut
                    .ClearHeaders()
                    Return False
                Finally
                    If Not IsNothing(objFileStream) Then
                        objFileStream.Close()
                    End If
                End Try

                ' Flush then End finishes the response, so no page markup follows the file bytes.
                .Flush()
                .End()
            End With

            HttpContext.Current.Server.ScriptTimeout = intScriptTimeOut
            blnSuccess = True
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Copies the stream in reads of up to 10000 bytes and flushes after each one, counting down
    ''' from the stream Length. If the client disconnects, the counter is set to -1 and the loop
    ''' stops early. The stream is closed here in every case, and exceptions are rethrown to the
    ''' caller.
    ''' </summary>
    Private Sub WriteStream(ByVal objResponse As HttpResponse, ByVal objStream As Stream)
        Dim byteBuffer(10000) As Byte
        Dim intBytesRead As Integer

        Try
            Dim intBytesToRead As Long = objStream.Length

            While intBytesToRead > 0
                If objResponse.IsClientConnected Then
                    intBytesRead = objStream.Read(byteBuffer, 0, 10000)
                    objResponse.OutputStream.Write(byteBuffer, 0, intBytesRead)
                    objResponse.Flush()

                    ReDim byteBuffer(10000)
                    ' For a 25000-byte stream whose reads each fill, the reads are 10000, 10000
                    ' and 5000, leaving 0.
                    intBytesToRead = intBytesToRead - intBytesRead
                Else
                    intBytesToRead = -1
                End If
            End While
        Catch exc As Exception
            Throw
        Finally
            If Not IsNothing(objStream) Then
                objStream.Close()
            End If
        End Try
    End Sub

    Public Function GetFileStream(ByVal objFile As DotNetNuke.Services.FileSystem.FileInfo) As Stream
        Dim fileManager As New FileController
        Dim objFileStream As Stream = Nothing


        ' Try to open file
        Dim objPortals As New PortalController
        Dim objPortal As PortalInfo = objPortals.GetPortal(objFile.PortalId)

        ' The path joins the portal's physical home directory, the file's relative folder and its
        ' name.
        Dim strFilePath As String = objPortal.HomeDirectoryMapPath & objFile.Folder & objFile.FileName
        ' Secure files are opened under an added .resources extension, and database files are
        ' loaded fully into memory. Any other storage location leaves the result as Nothing.
        Select Case objFile.StorageLocation
            Case FolderController.StorageLocationTypes.InsecureFileSystem
                'Insecure File
                objFileStream = New FileStream(strFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Case FolderController.StorageLocationTypes.SecureFileSystem
                'Secure File
                objFileStream = New FileStream(strFilePath & ".resources", FileMode.Open, FileAccess.Read, FileShare.Read)
            Case FolderController.StorageLocationTypes.DatabaseSecure
                objFileStream = New MemoryStream(fileManager.GetFileContent(objFile.FileId, objFile.PortalId))
        End Select

        Return objFileStream
    End Function

End Module
