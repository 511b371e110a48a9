Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Utilities

Partial Public MustInherit Class ClassicUpload
    Inherits UPGControlBase

#Region "Private Functions"
    ''' <summary>
    ''' Rebuilds the album drop-down from empty so a repeated bind cannot duplicate entries,
    ''' starting the walk at the root (parent id 0, level 0).
    ''' </summary>
    Private Sub BindParents()
        cboParentAlbum.Items.Clear()
        BindParentAlbums(0, 0, 0)

        ' A change in the drop-down is cancelled on the client whenever the client function
        ' isclickable returns false for it.
        cboParentAlbum.Attributes.Add("onchange", "if (!isclickable(this))return false;")
    End Sub

    ''' <summary>
    ''' Fills cboParentAlbum depth-first: each album is added, then its sub-albums are recursed into
    ''' at intLevel + 1, so children appear directly under their parent. currentAlbumId is passed
    ''' along unchanged.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        Dim objAlbums As ArrayList
        ' The branches are checked in this order and the first match wins, so in a personal
        ' gallery even an administrator is offered only their own albums here.
        If GalleryMode = RunMode.PersonalGallery Then
            'For personal galleries only users that have admin rights can edit the images of other users
            objAlbums = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        ElseIf (GalleryMode = RunMode.Community) And (UserPermission < PermissionType.Admin) Then
            'Similalrly if the gallery is a community gallery a user with less than administrator access can only
            'upload photos to his/her own personal albums
            objAlbums = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        ElseIf UserPermission >= PermissionType.Approval Then
            'Edit permission
            objAlbums = AlbumController.List(ModuleId, intparentId)
        ElseIf UserPermission >= PermissionType.Composing Then
            objAlbums = AlbumController.ListComposable(ModuleId, UserInfo, intparentId)
        Else
            ' Users below Composing get an empty list, which leaves the drop-down empty and sends
            ' Page_Load to the quick-create page.
            objAlbums = New ArrayList
        End If

        Dim objAlbum As AlbumInfo
        Dim i As Integer
        For i = 0 To objAlbums.Count - 1
            objAlbum = CType(objAlbums(i), AlbumInfo)
            ' RSS albums are not offered as targets, but their sub-albums are still walked below.
            If Not objAlbum.IsRss Then
                'strMargin is a series of '-' with a length of intlevel*4 to indent the albums based on their level
                Dim strMargin As String = "--------------------------------------------------------------------------------------------". _
                Substring(0, intLevel * 4)
                Dim strItems As String
                ' Albums with sub-albums get no photo count, and btnUpload_Click refuses them as
                ' targets, so they act only as headings. A leaf at level 2 titled Beach with 5
                ' photos shows as "--------Beach (5)".
                If objAlbum.SubAlbums > 0 Then
                    strItems = ""
                Else
                    strItems = " (" & objAlbum.Photos.ToString & ")"
                End If
                cboParentAlbum.Items.Add(New ListItem(strMargin & objAlbum.Title & strItems, objAlbum.ItemId.ToString))
            End If
            If objAlbum.SubAlbums > 0 Then
                BindParentAlbums(objAlbum.ItemId, currentAlbumId, intLevel + 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps an uploaded file name back to the number the client page used for its title, tag and
    ''' description fields, by searching the fileSummary client variable. Returns -1 when the name
    ''' is not found past the first character.
    ''' </summary>
    Private Function GetFileIndex(ByVal strFileName As String) As Integer
        'Not all browser implementations are uniform.  In our case Safari doesn't give a filepath.
        'So strip out any filepath from the filename.
        strFileName = Path.GetFileName(strFileName)
        Dim clientVariableValue As String = ClientAPI.GetClientVariable(Page, "fileSummary")
        ' For a value such as "file1=a.jpg;file2=b.jpg" and the name b.jpg, cutting at the last
        ' "b.jpg" gives "file1=a.jpg;file2=". Cutting at the last "=" gives "file1=a.jpg;file2".
        ' Keeping from the last "file" gives "file2", and dropping its four letters parses to 2.
        If clientVariableValue.IndexOf(strFileName) > 0 Then
            clientVariableValue = clientVariableValue.Substring(0, clientVariableValue.LastIndexOf(strFileName))
            clientVariableValue = clientVariableValue.Substring(0, clientVariableValue.LastIndexOf("="))
            clientVariableValue = clientVariableValue.Substring(clientVariableValue.LastIndexOf("file"))
            Return Utility.SafeParse(clientVariableValue.Substring(4))
        Else : Return -1
        End If
    End Function

    ''' <summary>
    ''' Reports whether strFile resolves to a location under strFolder, compared without regard to
    ''' case. GetFullPath resolves ".." first, so an entry named "..\x.jpg" lands outside and
    ''' returns False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal strFolder As String, ByVal strFile As String) As Boolean
        Dim strBase As String = Path.GetFullPath(strFolder)
        ' The trailing separator stops a sibling folder from matching by prefix; without it
        ' "C:\album" would match "C:\album2\x.jpg".
        If Not strBase.EndsWith(Path.DirectorySeparatorChar.ToString) Then strBase &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(strFile).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region " Web Form Designer Generated Code "

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        'Header
        ctlHeader.ID = "Header"
        ' The header control receives this module's configuration during Init, before any Load
        ' handler runs.
        ctlHeader.ModuleConfiguration = ModuleConfiguration
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RegisterScriptLibrary("jQuery.min.js")
        ClientAPI.RegisterClientReference(Me.Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn)

        Try
            ' The album list and the checks below run only on first display; on postback the
            ' existing list and selection are left as they are.
            If Not Page.IsPostBack Then
                'Display the Activation box if necessary
                If Not (PhotoController.CanAddNew) Then Response.Redirect(EditUrl("Activate"))

                ' A user with no remaining quota is redirected before any album list is built.
                If Not PhotoController.HaveQuotaToAdd(ModuleId, UserInfo) Then Response.Redirect(EditUrl("NoQuota"))

                BindParents()
                ' An empty list means there is no album to upload into, so the user is sent to
                ' create one. The return parameters lead back to this ClassicUpload view.
                If cboParentAlbum.Items.Count = 0 Then
                    Response.Redirect(EditUrl("Return", "ClassicUpload", "QuickCreateAlbum"))
                End If
                Try
                    ' Without a DefaultAlbum cookie, Request.Cookies returns Nothing and reading
                    ' Value throws. The catch below then selects the last album, the same as an
                    ' empty cookie.
                    Dim strDefAlbum As String = Request.Cookies("DefaultAlbum").Value
                    If Not (strDefAlbum = "") Then
                        'Select the Default Category for the next image uploaded
                        MakeSelection(cboParentAlbum, strDefAlbum)
                    Else
                        cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                    End If
                Catch ex As Exception
                    cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                End Try
            End If
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Try
            ' The selected value is the album ItemId written by BindParentAlbums; a negative
            ' result from SafeParse is treated as no selection.
            Dim intParentId As Integer = Utility.SafeParse(cboParentAlbum.SelectedValue)
            If intParentId < 0 Then
                RegisterClientError(Localize("PleaseSelectAnAlbum"))
                Exit Sub
            End If
            Dim objParent As AlbumInfo = AlbumController.Get(intParentId)
            ' Permission is checked again on the server because the posted value need not be one
            ' of the albums the user was shown.
            If Not AlbumController.HasPermission(objParent, UserInfo, PermissionType.Composing) Then
                RegisterClientError(Localize("NoPermissionInThisAlbum"))
                Exit Sub
            End If
            ' Only leaf albums accept uploads, matching the count-less heading entries in the
            ' drop-down.
            If objParent.SubAlbums > 0 Then
                RegisterClientError(Localize("AlbumNotSelectable"))
                Exit Sub
            End If

            ' Storing the album in a cookie lets Page_Load preselect it on the next visit.
            Response.Cookies.Add(New HttpCookie("DefaultAlbum", objParent.ItemId.ToString))
            Dim fileController As New FileSystemController(PortalSettings, objParent.ModuleId)
            ' The watermark file is resolved under the portal home directory and ServerPath, with
            ' forward slashes turned into backslashes to form a Windows path.
            If Me(UPGSettingKey_String.WatermarkImage) <> "" Then
                fileController.WaterMark = _
                    PortalSettings.HomeDirectoryMapPath & ServerPath.Replace("/", "\") & "\" & _
                    Me(UPGSettingKey_String.WatermarkImage)
                fileController.WMPosition = Me(UPGSettingKey_String.WatermarkPosition)
            End If
            Dim strInvalidList As String = ""
            Dim intCount As Integer = 0 'Keep track of items added
            Dim strPath As String = _
                    PortalSettings.HomeDirectoryMapPath & objParent.ServerPath & "\"
            ' Each posted file is handled on its own, and empty file inputs (ContentLength 0) are
            ' skipped. A .zip is unpacked as a batch; anything else is stored as a single photo.
            For p As Integer = 0 To Request.Files.Count - 1
                Dim postedFile As HttpPostedFile = Request.Files(p)
                If postedFile.ContentLength > 0 Then
                    Dim intIndex As Integer = GetFileIndex(postedFile.FileName)
                    If Path.GetExtension(postedFile.FileName).ToLower = ".zip" Then
                        Dim file_Zip As String = Path.Combine(strPath, Path.GetFileName(postedFile.FileName))
                        'Handle Zipped File Upload
                        Utility.SafeUpload(PortalId, strPath, postedFile, True) 'Saves zip file to disk and records to database

                        'Add images from zip to gallery
                        Dim intAddedOK As Integer = 0 'Initialize count for added items
                        ' The zip saved by SafeUpload is reopened from disk and read entry by
                        ' entry. The Finally closes the stream and deletes the zip even if adding
                        ' a photo throws.
                        Dim s As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(File.OpenRead(file_Zip))
                        Try
                        Dim theEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
                        'Iterate through all of the items in the zip file
                        Do
                            theEntry = s.GetNextEntry()
                            If Not (theEntry Is Nothing) Then
                                Dim strEntryPath As String = strPath + theEntry.Name
                                ' Directory entries are skipped, and IsInsideFolder drops any
                                ' entry whose name would resolve outside strPath.
                                If Not (theEntry.IsDirectory) AndAlso IsInsideFolder(strPath, strEntryPath) Then
                                    'skip over directory names and entries outside the album folder
                                    'Extract current item and add it to the database
                                    Dim intRes As Integer = PhotoController.Add(fileController, objParent, New FileInfo(strEntryPath), UserInfo, False)
                                    ' Add returns a positive photo id on success, and only those
                                    ' results count toward intAddedOK.
                                    If intRes > 0 Then
                                        intAddedOK += 1
                                    End If
                                End If
                            End If
                        Loop Until theEntry Is Nothing
                        Finally
                            s.Close()
                            File.Delete(file_Zip) 'Delete zip file
                        End Try

                        intCount += intAddedOK
                        'Check to see if notification is nescessary
                        Dim blnNeedsApproval As Boolean = False
                        ' Moderators are told how many photos came from this zip only when the
                        ' album needs approval and the uploader cannot approve. Uploads from users
                        ' with approval rights send no notice.
                        If objParent.NeedApproval AndAlso Not AlbumController.HasPermission(objParent, UserInfo, PermissionType.Approval) Then
                            blnNeedsApproval = True
                        End If
                        If blnNeedsApproval Then PhotoController.NotifyAlbumModerators(objParent.ItemId, intAddedOK)
                    Else
                        ' The uploader's UserID is prefixed to the stored name, and
                        ' Path.GetFileName drops the client path. User 7 posting "C:\pics\a.jpg"
                        ' therefore saves "7.a.jpg" in the album folder.
                        Dim filename As String = Path.Combine(strPath, UserInfo.UserID.ToString & "." & Path.GetFileName(postedFile.FileName))
                        postedFile.SaveAs(filename)

                        Dim intRes As Integer = PhotoController.Add(fileController, objParent, New FileInfo(filename), UserInfo)
                        If intRes > 0 Then
                            intCount += 1
                            ' The number from GetFileIndex ties this file to the form fields
                            ' title{n}, tag{n} and description{n}; a result of -1 skips them.
                            If intIndex > 0 Then
                                'Save title, tags & description
                                Dim strTitle As String = Request.Form("title" & intIndex.ToString)
                                Dim strTag As String = Request.Form("tag" & intIndex.ToString)
                                Dim strDescription As String = Request.Form("description" & intIndex.ToString)
                                ' Only fields the user filled in overwrite stored values, and the
                                ' photo is reloaded and saved only when at least one field is
                                ' non-empty.
                                If strTitle <> "" Or strTag <> "" Or strDescription <> "" Then
                                    Dim objPhoto As PhotoInfo = PhotoController.Get(intRes)
                                    If strTitle <> "" Then objPhoto.Title = strTitle
                                    If strTag <> "" Then objPhoto.TagString = strTag
                                    If strDescription <> "" Then objPhoto.Description = strDescription
                                    PhotoController.QuickUpdate(objPhoto)
                                End If
                            End If
                        Else
                            ' Only code -2 produces a message, with [FILENAME] replaced by the
                            ' bare file name; other failure codes add nothing. The "\n\n"
                            ' separators are literal backslash-n characters, not line breaks.
                            Select Case intRes
                                Case -2
                                    Dim strError As String = Localize("FileNotSupported")
                                    If strError.IndexOf("[FILENAME]") >= 0 Then strError = strError.Replace("[FILENAME]", Path.GetFileName(postedFile.FileName))
                                    strInvalidList = strInvalidList & strError & "\n\n"
                            End Select
                        End If
                    End If
                End If 'If postedFile.ContentLength > 0
            Next
            ' Messages for rejected files come first, then the summary. The total counts single
            ' files and zip entries together.
            If intCount > 0 Then
                RegisterClientError(strInvalidList & Localize("XPhotosAdded").Replace("[TOTAL]", intCount.ToString))
            Else
                RegisterClientError(strInvalidList & Localize("NoPhotosUploaded"))
            End If
        Catch ex As Exception
            Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        SimpleReturn()
    End Sub

End Class
