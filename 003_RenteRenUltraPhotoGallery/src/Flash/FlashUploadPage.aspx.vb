Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Portals

Namespace Flash
Partial Public Class FlashUploadPage
    Inherits AspxPageBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Set only on the loadalbums path, before loadAlbums runs. loadAlbums reads both fields at
    ''' every level of its recursion to choose which albums to list.
    ''' </summary>
    Private galleryMode As RunMode
    Private userPermission As UPGPermission

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Answers the Flash uploader with an XML document. Action "loadalbums" returns the album tree
    ''' the current user may upload to. Any other action, or none, saves the posted files into an
    ''' album. Every outcome ends the response.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Response.ContentType = "text/xml"

        Dim objXmlTextWriter As New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
        objXmlTextWriter.WriteStartDocument()
        ' Result attributes (userId, result, error) are written onto this root element, so they
        ' must come before any child element is opened.
        objXmlTextWriter.WriteStartElement("FlashUpload")
        Dim intModuleId As Integer = Utility.SafeParse(Request.QueryString("ModuleId"))
        Dim objModules As New ModuleController()
        Dim objSettings As Hashtable = objModules.GetModuleSettings(intModuleId)
        Dim intResult As Integer
        Dim intGalleryMode As Integer
        Dim strSettingKey As String
        ' Lowercased, so the action match ignores case. A missing action falls to the upload
        ' branch.
        Select Case Utility.SafeToString(Request.QueryString("action")).ToLower()
            Case "loadalbums"
                Dim objUser As UserInfo = UserController.GetCurrentUserInfo()
                ' Users who are not logged in have a negative UserID here.
                If objUser.UserID < 0 Or intModuleId < 0 Then
                    closeXmlWithError(objXmlTextWriter, "You should login first")
                    Return
                End If

                objXmlTextWriter.WriteAttributeString("userId", objUser.UserID.ToString())

                ' The per-module permission table is only read from the data cache here, never
                ' rebuilt. If the table or the user's entry is absent, the request ends with an
                ' error.
                strSettingKey = "UPGPermissionCenter_" & intModuleId.ToString()
                Dim objAllPermissions As Hashtable = DirectCast(DataCache.GetCache(strSettingKey), Hashtable)
                If objAllPermissions Is Nothing Then
                    closeXmlWithError(objXmlTextWriter, "Unable to get the permission cache of module " & intModuleId.ToString())
                    Return
                End If
                If Not objAllPermissions.Contains(objUser.UserID) Then
                    closeXmlWithError(objXmlTextWriter, "Unable to get the permission cache of user " & objUser.UserID.ToString())
                    Return
                Else
                    ' The cached value is converted to Integer and then to the permission level
                    ' that loadAlbums compares against.
                    userPermission = CType(CInt(objAllPermissions(objUser.UserID)), UPGPermission)
                End If

                objXmlTextWriter.WriteStartElement("albums")

                ' CInt of a missing setting yields 0, so an unset or non-positive mode falls back
                ' to Normal.
                intGalleryMode = CInt(objSettings(UPGSettingKey_Int.GalleryMode.ToString()))

                If intGalleryMode > 0 Then
                    galleryMode = CType(intGalleryMode, RunMode)
                Else
                    galleryMode = RunMode.Normal
                End If

                ' Starts at parent 0, the top level; loadAlbums recurses into sub-albums from
                ' there.
                loadAlbums(intModuleId, objUser, 0, objXmlTextWriter)
                objXmlTextWriter.WriteEndElement()
                ' An empty resources element is always emitted after the album list.
                objXmlTextWriter.WriteStartElement("resources")
                objXmlTextWriter.WriteEndElement()
            Case Else 'flash uploading
                ' This branch identifies the user through portalId and userId in the query string
                ' rather than the logged-in session. The resulting user is stored in the request
                ' items under "UserInfo".
                Dim intPortalId As Integer = Utility.SafeParse(Request.QueryString("portalId"))
                Dim intUserId As Integer = Utility.SafeParse(Request.QueryString("userId"))
                Dim objUser As UserInfo = New UserController().GetUser(intPortalId, intUserId)
                HttpContext.Current.Items("UserInfo") = objUser
                If objUser Is Nothing Then
                    LogHandler.Log("unable to get userinfo for user " & intUserId.ToString() & " in portal " & intPortalId.ToString() & vbCrLf & "upload url=" & Request.RawUrl)
                Else
                    If objUser.UserID < 0 Then
                        LogHandler.Log("got userinfo for user " & intUserId.ToString() & " in portal " & intPortalId.ToString() & ", but it seems to be invalid")
                    End If
                End If

                ' OrElse keeps the UserID check from running when no user was found.
                If objUser Is Nothing OrElse objUser.UserID < 0 Or intModuleId < 0 Then
                    closeXmlWithError(objXmlTextWriter, "You should login first")
                    Return
                End If
                Dim intAlbumId As Integer = Utility.SafeParse(Request.QueryString("AlbumId"))

                ' Zero, negative or unparsable album ids are rejected before any lookup.
                If intAlbumId <= 0 Then
                    closeXmlWithError(objXmlTextWriter, "The selected album is invalid")
                    Return
                End If

                Dim objAlbum As AlbumInfo = AlbumController.Get(intAlbumId)

                ' Editors of the album's module skip the check. Everyone else needs Composing
                ' permission on the album itself.
                If objAlbum Is Nothing OrElse Not Editable(objAlbum.ModuleId) Then
                    If Not AlbumController.HasPermission(objAlbum, objUser, PermissionType.Composing) Then
                        closeXmlWithError(objXmlTextWriter, "You don't have compose permission in selected album(userid=" & objUser.UserID.ToString() & ")")
                        Return
                    End If
                End If

                Dim objFs As New FileSystemController(CurrentPortalSettings, objAlbum.ModuleId)
                ' CStr of a missing setting gives "", so a watermark is applied only when an image
                ' name is configured. For example, ServerPath "Gallery/Main" with "wm.png" gives
                ' the home map path + "Gallery\Main\wm.png".
                Dim strValue As String = CStr(objSettings(UPGSettingKey_String.WatermarkImage.ToString()))
                If strValue <> "" Then
                    Dim strServerPath As String = CStr(objSettings(UPGSettingKey_String.ServerPath.ToString()))
                    objFs.WaterMark = PortalSettings.HomeDirectoryMapPath & strServerPath.Replace("/", "\") & "\" & strValue
                    objFs.WMPosition = CStr(objSettings(UPGSettingKey_String.WatermarkPosition.ToString()))
                End If

                ' Uploaded files are saved directly into the album's folder under the portal's
                ' physical home directory.
                Dim strDestFolder As String = CurrentPortalSettings.HomeDirectoryMapPath & objAlbum.ServerPath
                For i As Integer = 0 To Me.Request.Files.Count - 1
                    Dim file As HttpPostedFile = Request.Files(i)

                    ' Empty file slots are skipped.
                    If file.ContentLength > 0 Then
                        ' Only the file name is kept from the client path, and it is prefixed with
                        ' the user ID. For example, user 7 posting "C:\pics\a.jpg" saves "7.a.jpg"
                        ' in the album folder.
                        Dim strFilePath As String = Path.Combine(strDestFolder, objUser.UserID.ToString() & "." & Path.GetFileName(file.FileName))
                        file.SaveAs(strFilePath)
                        intResult = PhotoController.Add(objFs, objAlbum, New FileInfo(strFilePath), objUser)

                        ' A positive result from PhotoController.Add means the photo was added;
                        ' zero or below is an error code.
                        If intResult > 0 Then
                            objXmlTextWriter.WriteAttributeString("result", "uploaded")
                        Else
                            Dim strMsg As String = "The image is not uploaded"
                            ' Adding 3 maps the codes -1, -2 and -3 to 2, 1 and 0. For example, -2
                            ' becomes 1, the unsupported-media message, while 0 or anything below
                            ' -3 gets the generic message.
                            Select Case intResult + 3 'minus 3 is the max error code
                                Case 2
                                    strMsg = "UMG is not activated."
                                Case 1
                                    strMsg = Path.GetFileName(file.FileName) & " is not supported media"
                                Case 0
                                    strMsg = "You donot have quota to upload more images"
                                Case Else
                                    strMsg = "Your image could not be saved"
                            End Select

                            ' The first failing file ends the whole response, so later files in
                            ' the same post are not processed.
                            closeXmlWithError(objXmlTextWriter, strMsg)
                            Return
                        End If
                    End If
                Next
        End Select

        ' Closes the root on the success paths; the error paths close it inside closeXmlWithError
        ' instead.
        objXmlTextWriter.WriteEndElement()

        objXmlTextWriter.WriteEndDocument()
        objXmlTextWriter.Flush()
        objXmlTextWriter.Close()

        Response.Write("")

        Response.End()
    End Sub

    ''' <summary>
    ''' Logs the message and writes it as an error attribute on the element still open. That element
    ''' is the root, since every caller runs before a child element is started. It then closes the
    ''' document and ends the response, so the caller's Return is only a fallback.
    ''' </summary>
    Private Sub closeXmlWithError(ByVal objX As XmlTextWriter, ByVal message As String)
        LogHandler.Log(message)
        objX.WriteAttributeString("error", message)
        objX.WriteEndElement()
        objX.WriteEndDocument()
        objX.Flush()
        objX.Close()
        Response.End()
    End Sub

    ''' <summary>
    ''' Writes one album element per listed album under parentId and recurses into albums that have
    ''' sub-albums, so the XML nests the same way as the album tree.
    ''' </summary>
    Private Sub loadAlbums(ByVal moduleId As Integer, ByVal userInfo As UserInfo, ByVal parentId As Integer, ByVal objX As XmlTextWriter)
        Dim lstAlbums As ArrayList
        ' Checked in order. A personal gallery, or a community gallery for users below Moderate,
        ' shows only the user's own albums. Approve or higher sees every album, and Compose or
        ' higher sees the albums it may compose in. Anyone else gets an empty list.
        If galleryMode = RunMode.PersonalGallery Then
            lstAlbums = AlbumController.ListByUser(moduleId, parentId, userInfo.UserID)
        ElseIf galleryMode = RunMode.Community And userPermission < UPGPermission.Moderate Then
            lstAlbums = AlbumController.ListByUser(moduleId, parentId, userInfo.UserID)
        ElseIf userPermission >= UPGPermission.Approve Then
            lstAlbums = AlbumController.List(moduleId, parentId)
        ElseIf userPermission >= UPGPermission.Compose Then
            lstAlbums = AlbumController.ListComposable(moduleId, userInfo, parentId)
        Else
            lstAlbums = New ArrayList
        End If

        For i As Integer = 0 To lstAlbums.Count - 1
            Dim objAlbum As AlbumInfo = DirectCast(lstAlbums(i), AlbumInfo)

            ' RSS albums are left out of the upload targets.
            If Not objAlbum.IsRss Then
                objX.WriteStartElement("album")
                objX.WriteAttributeString("name", objAlbum.Title)
                objX.WriteAttributeString("itemid", objAlbum.ItemId.ToString())

                ' Parent albums are marked not selectable. This attribute must be written before
                ' the recursive call opens child album elements inside this one.
                If objAlbum.SubAlbums > 0 Then
                    objX.WriteAttributeString("selectable", "false")
                    loadAlbums(moduleId, userInfo, objAlbum.ItemId, objX)
                End If

                objX.WriteEndElement()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each access builds a new log on FlashUpload.txt at the site root. It first deletes the file
    ''' once it passes 1 MiB (1048576 bytes), so the log restarts instead of growing.
    ''' </summary>
    Private ReadOnly Property LogHandler() As EventLog
        Get
            Dim strFileName As String = Server.MapPath("/FlashUpload.txt")
            If File.Exists(strFileName) Then
                Dim fileInfo As New IO.FileInfo(strFileName)
                If fileInfo.Length > 1048576 Then
                    File.Delete(strFileName)
                End If
            End If
            Return New EventLog(strFileName)
        End Get
    End Property

    ''' <summary>
    ''' True when the current user is in the module's edit roles, the active tab's administrator
    ''' roles or the portal administrator role. An unknown module gives False. The module is looked
    ''' up with tab -1.
    ''' </summary>
    Private ReadOnly Property Editable(ByVal moduleId As Integer) As Boolean
        Get
            Dim blnEdit As Boolean = False
            Dim objModules As New ModuleController
            Dim objModule As ModuleInfo = objModules.GetModule(moduleId, -1)
            If Not objModule Is Nothing Then
                blnEdit = (IsInRoles(objModule.AuthorizedEditRoles) OrElse IsInRoles(PortalSettings.ActiveTab.AdministratorRoles) OrElse IsInRoles(PortalSettings.AdministratorRoleName))
            End If
            Return blnEdit
        End Get
    End Property

    ''' <summary>
    ''' Checks the logged-in user from GetCurrentUserInfo, not the user named in the upload query.
    ''' Superusers always pass and a null role list never does. Semicolon-separated roles are turned
    ''' into the comma form before the check.
    ''' </summary>
    Private Function IsInRoles(ByVal roles As String) As Boolean
        If Not roles Is Nothing Then
            Dim contxt As HttpContext = HttpContext.Current

            Dim userInfo As UserInfo = UserController.GetCurrentUserInfo()

            If userInfo.IsSuperUser Then
                Return True
            Else
                Return Utility.IsInRole(userInfo.UserID, roles.Replace(";", ","), userInfo.PortalID)
            End If
        End If
        Return False
    End Function
End Class
End Namespace
