Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for a control where a user picks a leaf album and adds media to it from web
''' addresses. Images are downloaded into the album folder on the server. Other media types are
''' handed over as URLs.
''' </summary>
Public MustInherit Class AddFromURL
    Inherits UPGControlBase

#Region " Web Form Designer Generated Code "


    ''' <summary>
    ''' Refills the album dropdown from the root (parent 0, depth 0). It then adds a client onchange
    ''' handler that cancels the change when the client-side isclickable check returns false.
    ''' </summary>
    Private Sub BindParents()
        cboParentAlbum.Items.Clear()
        BindParentAlbums(0, 0, 0)
        cboParentAlbum.Attributes.Add("onchange", "if (!isclickable(this))return false;")
    End Sub

    ''' <summary>
    ''' Chooses the album source by mode and permission. A personal gallery, or a community user
    ''' below SuperUser, sees only their own albums. Otherwise Administer sees all albums, Composing
    ''' sees the composable ones, and anyone else gets an empty list. The method recurses
    ''' depth-first, so each album's children follow it directly in the dropdown. currentAlbumId is
    ''' passed along unchanged.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        Dim List As ArrayList
        If GalleryMode = RunMode.PersonalGallery Then
            List = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        ElseIf GalleryMode = RunMode.Community And UserPermission < PermissionType.SuperUser Then
            List = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        Else
            If UserPermission >= PermissionType.Administer Then
                List = AlbumController.List(ModuleId, intparentId)
            ElseIf UserPermission >= PermissionType.Composing Then
                List = AlbumController.ListComposable(ModuleId, UserInfo, intparentId)
            Else
                List = New ArrayList
            End If
        End If

        For i As Integer = 0 To List.Count - 1
            Dim Album As AlbumInfo = CType(List(i), AlbumInfo)
            If Not Album.IsRss Then
                ' Four dashes per nesting level, so depth 2 gives "--------". Substring raises an
                ' error once intLevel*4 exceeds the literal's length, which bounds the depth.
                Dim preText As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                Dim PhotoString As String
                If Album.SubAlbums > 0 Then
                    PhotoString = ""
                Else
                    PhotoString = " (" & Album.Photos.ToString & ")"
                End If
                cboParentAlbum.Items.Add( _
                New ListItem(preText & Album.Title & PhotoString, Album.ItemId.ToString))
            End If
            If Album.SubAlbums > 0 Then BindParentAlbums(Album.ItemId, currentAlbumId, intLevel + 1)
        Next

    End Sub

    'Required by the Web Form Designer
    <Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

    ''' <summary>
    ''' Header control; it gets its ID and module configuration during Init.
    ''' </summary>
    Protected ctlHeader As Header

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = ModuleConfiguration
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registered on every request, including postbacks.
        Me.RegisterScriptLibrary("jQuery.min.js")
        Try
            If Not Page.IsPostBack Then
                ' These checks run in order on the first load: activation, then quota, then
                ' binding. If no album can be listed, the user is sent to quick album creation
                ' with return parameters naming this control.
                If Not PhotoController.CanAddNew Then Response.Redirect(EditUrl("Activate"))
                If Not PhotoController.HaveQuotaToAdd(ModuleId, UserInfo) Then Response.Redirect(EditUrl("NoQuota"))
                BindParents()
                If cboParentAlbum.Items.Count = 0 Then Response.Redirect(EditUrl("Return", "AddFromURL", "QuickCreateAlbum"))
                Try
                    Dim defaultAlbum As String = Request.Cookies("DefaultAlbum").Value
                    If defaultAlbum <> "" Then
                        MakeSelection(cboParentAlbum, defaultAlbum)
                    Else
                        cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                    End If
                Catch ex As Exception
                    cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                End Try
            End If
        Catch exc As Exception
            DotNetNuke.Services.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Try
            ' A value below zero is treated as no album chosen.
            Dim ParentId As Integer = Utility.SafeParse(cboParentAlbum.SelectedValue)
            If ParentId < 0 Then
                RegisterClientError(Localize("PleaseSelectAnAlbum"))
                Return
            End If

            Dim ParentAlbum As AlbumInfo = AlbumController.Get(ParentId)
            If Not AlbumController.HasPermission(ParentAlbum, UserInfo, PermissionType.Composing) Then
                RegisterClientError(Localize("NoPermissionInThisAlbum"))
                Return
            End If
            ' Only albums without sub-albums can receive photos, matching the count labels in the
            ' dropdown.
            If ParentAlbum.SubAlbums > 0 Then
                RegisterClientError(Localize("AlbumNotSelectable"))
                Return
            End If
            ' Remembers the chosen album so the next first load preselects it.
            Response.Cookies.Add(New HttpCookie("DefaultAlbum", ParentAlbum.ItemId.ToString))
            Dim _FSC As New FileSystemController(Me.PortalSettings, ParentAlbum.ModuleId)

            ' The watermark path is the portal home map path, then ServerPath with "/" turned into
            ' "\", then the configured image name. For example, "/a/b" becomes "\a\b\" before the
            ' file name.
            If Me.Item(UPGSettingKey_String.WatermarkImage) <> "" Then
                _FSC.WaterMark = _
                PortalSettings.HomeDirectoryMapPath & _
                ServerPath.Replace("/", "\") & "\" & _
                Item(UPGSettingKey_String.WatermarkImage)
                _FSC.WMPosition = Item(UPGSettingKey_String.WatermarkPosition)
            End If

            Dim strResults As String = ""
            Dim intAddCount As Integer = 0
            ' Each value of the repeated "file" form field is one URL to add.
            For i As Integer = 0 To Me.Request.Form.GetValues("file").Length - 1
                Dim URL As String = Me.Request.Form.GetValues("file")(i)
                Dim intDotLocation As Integer = URL.IndexOf("://")
                ' A URL is processed only when three checks pass: "://" appears after position 0,
                ' the literal domain text is absent or at position 0, and the untrimmed length
                ' exceeds 13. Trimming happens after these checks.
                If intDotLocation > 0 And URL.IndexOf("yourdomain.com") <= 0 And URL.Length > 13 Then
                    URL = URL.Trim
                    Dim strFailedMessage As String = Localize("FileNotSupported")
                    ' The [FILENAME] placeholder becomes the last path segment of the URL.
                    If strFailedMessage.IndexOf("[FILENAME]") >= 0 Then
                        strFailedMessage = strFailedMessage.Replace("[FILENAME]", System.IO.Path.GetFileName(URL))
                    End If
                    Select Case Utility.GetURLMediaType(URL)
                        Case MediaType.Image
                            If Me.Item(UPGSettingKey_Boolean.SupportImages) Then
                                Try
                                    Dim strUploadDirectory As String = PortalSettings.HomeDirectoryMapPath + ParentAlbum.ServerPath & "\"
                                    ' The saved name is prefixed with the user id. User 7 adding
                                    ' ".../cat.jpg" gets "7.cat.jpg" in the album's folder.
                                    Dim strSaveFileName As String = System.IO.Path.Combine(strUploadDirectory, UserInfo.UserID.ToString & "." & System.IO.Path.GetFileName(URL))
                                    ' A file is rejected in two cases: the combined name no longer
                                    ' reads as an image, or its resolved full path does not start
                                    ' with the upload directory (for example, through ".."
                                    ' segments).
                                    If Utility.GetURLMediaType(System.IO.Path.GetFileName(strSaveFileName)) <> MediaType.Image OrElse _
                                        Not System.IO.Path.GetFullPath(strSaveFileName).StartsWith(System.IO.Path.GetFullPath(strUploadDirectory), StringComparison.OrdinalIgnoreCase) Then
                                        strResults &= strFailedMessage & "\n\n"
                                        Continue For
                                    End If
                                    Using objStream As System.IO.Stream = Utility.GetUrlStream(URL)
                                        ' CreateNew throws if the file already exists. The inner
                                        ' Catch reports that as an error line for this URL, and
                                        ' the loop continues.
                                        Using objFS As New System.IO.FileStream(strSaveFileName, System.IO.FileMode.CreateNew)
                                            ' Copies in 256-byte chunks until Read returns 0.
                                            Dim intBufLen As Integer = 256
                                            Dim arrBuffer(intBufLen - 1) As [Byte]
                                            Dim intCount As Integer = objStream.Read(arrBuffer, 0, intBufLen)
                                            Do While intCount > 0
                                                objFS.Write(arrBuffer, 0, intCount)
                                                intCount = objStream.Read(arrBuffer, 0, intBufLen)
                                            Loop
                                        End Using
                                    End Using
                                    Dim PhotoItemId As Integer = PhotoController.Add(_FSC, ParentAlbum, New System.IO.FileInfo(strSaveFileName), UserInfo)
                                    If PhotoItemId > 0 Then intAddCount += 1

                                Catch ex As Exception
                                    ' Only the text before the first CrLf of the exception is
                                    ' reported.
                                    Dim strException As String = ex.ToString
                                    strException = strException.Substring(0, strException.IndexOf(vbCrLf))
                                    strResults &= strException & "\n\n"
                                End Try
                            Else
                                strResults &= strFailedMessage & "\n\n"
                            End If
                        Case Else
                            ' A positive id counts as added. -2 is reported as unsupported, and
                            ' other non-positive results are passed over without a message.
                            Dim PhotoItemId As Integer = PhotoController.Add(_FSC, ParentAlbum, URL, UserInfo, False)
                            If PhotoItemId > 0 Then
                                intAddCount += 1
                            Else
                                Select Case PhotoItemId
                                    Case -2 'file not supported
                                        strResults &= strFailedMessage & "\n\n"
                                End Select
                            End If
                    End Select
                End If
            Next
            ' Messages are joined with a literal "\n\n" for client-side display, then the total is
            ' appended. With 3 added, [TOTAL] becomes "3". Success is also shown through
            ' RegisterClientError.
            If intAddCount > 0 Then
                RegisterClientError(strResults & Localize("XPhotosAdded").Replace("[TOTAL]", intAddCount.ToString))
            Else
                RegisterClientError(strResults & Localize("NoPhotosUploaded"))
            End If
        Catch exc As Exception
            DotNetNuke.Services.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        SimpleReturn()
    End Sub

End Class
