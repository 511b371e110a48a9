Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization

Imports System
Imports System.IO

Partial Public Class Download
    Inherits AspxPageBase


#Region " Web Form Designer Generated Code "

    'This call is required by the ASP.NET Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Required by the Web Form Designer
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Ids of zero or below end the request with an empty response.
        Dim intDownloadId As Integer = Utility.SafeParse(Me.Request.QueryString("DownloadId"))
        Dim intPortalId As Integer = CurrentPortalSettings.PortalId
        If intDownloadId <= 0 Then
            Exit Sub
        End If

        Dim objPhotoInfo As PhotoInfo
        Dim objUserInfo As DotNetNuke.Entities.Users.UserInfo

        ' Stays 0 when no current user info is returned.
        Dim intUserId As Integer
        objUserInfo = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo()
        If Not objUserInfo Is Nothing Then
            intUserId = objUserInfo.UserID
        End If

        objPhotoInfo = PhotoController.Get(intDownloadId)
        If objPhotoInfo Is Nothing Then
            Exit Sub
        End If

        Dim objAlbumInfo As AlbumInfo
        ' Free items only need view permission on their album, while priced items need a recorded
        ' purchase.
        If Utility.GetItemPrice(objPhotoInfo.ItemId) <= 0 Then
            If objPhotoInfo.AlbumId > 0 Then
                'check view permission
                objAlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

                ' The album owner always passes. For anyone else, a non-empty ViewRoles list
                ' requires role membership or superuser status, and an empty ViewRoles list lets
                ' everyone through.
                If objAlbumInfo.Owner <> intUserId Then
                    If objAlbumInfo.ViewRoles <> "" Then
                        If Not Utility.IsInRole(intUserId, objAlbumInfo.ViewRoles, intPortalId) And Not objUserInfo.IsSuperUser Then
                            Me.Response.Write(Localization.GetString("NoViewPermission", LocalResourceFile))
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' The download counter is saved before the file is sent, so an interrupted transfer
            ' still counts.
            objPhotoInfo.ResDownloads += 1
            PhotoController.QuickUpdate(objPhotoInfo)
            PerformDownload(objPhotoInfo)
        Else
            ' Visitors with a user id of 0 or less get the priced message without any purchase
            ' lookup.
            If intUserId <= 0 Then
                Me.Response.Write(Localization.GetString("PricedStuff", LocalResourceFile))
                Exit Sub
            End If

            If PhotoController.IsUserPurchased(intDownloadId, objUserInfo.UserID) Then
                objPhotoInfo.ResDownloads += 1
                PhotoController.QuickUpdate(objPhotoInfo)
                PerformDownload(objPhotoInfo)
            Else
                Me.Response.Write(Localization.GetString("PricedStuff", LocalResourceFile))
            End If
        End If
    End Sub

    Private Sub PerformDownload(ByVal objPhotoInfo As PhotoInfo)
        ' When ResName is a URL the browser is redirected there, and Response.Redirect ends the
        ' response, so the local file path below is not reached.
        If Utility.IsURL(objPhotoInfo.ResName) Then
            Me.Response.Redirect(objPhotoInfo.ResName)
        End If

        Dim strRootPath As String
        strRootPath = PortalSettings.HomeDirectory
        Dim strServerPath As String
        ' Local files come from the Downloads subfolder of the album's ServerPath_Left under the
        ' portal home directory, stored as ResName. The browser is offered ResOriginalName
        ' instead.
        strServerPath = Me.Server.MapPath(strRootPath & AlbumController.Get(objPhotoInfo.AlbumId).ServerPath_Left & "/Downloads/" & objPhotoInfo.ResName)

        ' A VB array bound of 10000 gives 10001 bytes, and each read asks for at most 10000 of
        ' them.
        Dim theBytes(10000) As [Byte]
        Dim theContentLength As Long
        Dim theBytesRead As Integer

        Dim sDownloadName As String
        sDownloadName = objPhotoInfo.ResOriginalName

        Dim fs As Stream = Nothing
        Try
            fs = New FileStream(strServerPath, FileMode.Open, FileAccess.Read, FileShare.Read)
            theContentLength = fs.Length
            Me.Response.ContentType = "application/octet-stream"
            ' The file name is URL-encoded as UTF-8 so that non-ASCII names survive in the header.
            Me.Response.AddHeader("Content-Disposition", "attachment; filename=" & System.Web.HttpUtility.UrlEncode(sDownloadName, System.Text.Encoding.UTF8))

            ' The file is copied in flushed chunks until its length is used up; a 25000-byte file
            ' takes reads of 10000, 10000 and 5000.
            While theContentLength > 0
                If Me.Response.IsClientConnected Then
                    theBytesRead = fs.Read(theBytes, 0, 10000)
                    Me.Response.OutputStream.Write(theBytes, 0, theBytesRead)
                    Me.Response.Flush()
                    theBytes = New [Byte](10000) {}
                    theContentLength -= theBytesRead
                Else
                    ' When the client has disconnected, -1 ends the loop without reading any
                    ' further.
                    theContentLength = -1
                End If
            End While
        Catch exc As Exception
            Me.Response.Write("Error : " & exc.Message)
        Finally
            ' The stream is closed whether the copy finished, stopped on disconnect or failed.
            If Not IsNothing(fs) Then
                fs.Close()
            End If
        End Try
    End Sub
End Class
