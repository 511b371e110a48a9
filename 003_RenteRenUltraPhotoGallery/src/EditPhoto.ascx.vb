Imports System.IO
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Application

Partial Class EditPhoto
    Inherits UPGControlBase

#Region " Web Form Designer "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs in Init, before Load, so the header control already has its fixed ID and this module's
    ''' configuration when it renders.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = ModuleConfiguration
    End Sub

#End Region

    ''' <summary>
    ''' Clears the album dropdown and refills it starting from the root (parent 0) at depth 0. The
    ''' client onchange handler stops the selection change whenever the page script isclickable
    ''' returns false for the dropdown.
    ''' </summary>
    Private Sub BindParents()


        cboParentAlbum.Items.Clear()

        BindParentAlbums(0, 0, 0)
        cboParentAlbum.Attributes.Add("onchange", "if (!isclickable(this))return false;")


    End Sub

    ''' <summary>
    ''' Walks the album tree depth-first, adding one dropdown entry per album. The gallery mode and
    ''' the user's permission decide which albums are listed at each level. currentAlbumId is passed
    ''' down unchanged on each recursive call.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        Dim list As ArrayList
        ' A personal gallery only ever offers the current user's own albums.
        If GalleryMode = RunMode.PersonalGallery Then
            list = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        Else
            If GalleryMode = RunMode.Community And UserPermission <= PermissionType.Approval Then  'Owner
                list = AlbumController.ListByUser(ModuleId, intparentId, UserId)
            Else
                ' Outside those cases, Approval or higher lists every album under the parent,
                ' PostAndComment lists only the albums ListComposable returns, and any lower
                ' permission gets an empty list, so no entries are added.
                If UserPermission >= PermissionType.Approval Then
                    list = AlbumController.List(ModuleId, intparentId)
                Else
                    If UserPermission >= PermissionType.PostAndComment Then
                        list = AlbumController.ListComposable(ModuleId, UserInfo, intparentId)
                    Else
                        list = New ArrayList()
                    End If
                End If
            End If
        End If

        ' Each album is added before its sub-albums are walked, so descendants follow their parent
        ' directly and the indentation reads as a tree.
        For i As Integer = 0 To list.Count - 1
            Dim item As AlbumInfo = CType(list(i), AlbumInfo)
            ' RSS albums are never offered as targets, but the sub-album check below sits outside
            ' this If, so their children are still listed.
            If Not (item.IsRss) Then
                ' Four dashes per level of depth: level 0 has no prefix and level 2 gets eight
                ' dashes.
                Dim Indent As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                Dim photoNum As String
                ' Only albums without sub-albums show a photo count. For example, a leaf album
                ' "Trips" holding 5 photos at level 1 reads "----Trips (5)". btnMove_Click also
                ' refuses targets that have sub-albums.
                If item.SubAlbums > 0 Then
                    photoNum = ""
                Else
                    photoNum = " (" & item.Photos.ToString & ")"
                End If
                ' The item value is the album ItemId as text, which MakeSelection matches against
                ' and btnMove_Click parses back.
                cboParentAlbum.Items.Add(New ListItem(Indent & item.Title & photoNum, item.ItemId.ToString))
            End If

            If item.SubAlbums > 0 Then
                BindParentAlbums(item.ItemId, currentAlbumId, intLevel + 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Kept in ViewState so the photo's album, set on the first load, survives postbacks for
    ''' ReturnUrl. If it was never set, CInt of the missing entry gives 0.
    ''' </summary>
    Private Property BelongToAlbum() As Integer
        Get
            Return CInt(ViewState("BelongToAlbum"))
        End Get
        Set(ByVal Value As Integer)
            ViewState("BelongToAlbum") = Value
        End Set
    End Property

    ''' <summary>
    ''' Picks the page to return to from the lower-cased ctl query value. "editphoto" goes to the
    ''' Manage view and "editphoto2" to the MyPhotos view, both keyed by AlbumId. Any other value
    ''' returns an empty string.
    ''' </summary>
    Private Function ReturnUrl() As String
        Dim sourceTab As String = Request.QueryString("ctl").ToLower
        Select Case Request.QueryString("ctl").ToLower
            Case "editphoto"
                Return EditUrl("AlbumId", BelongToAlbum.ToString, "Manage")
            Case "editphoto2"
                Return EditUrl("AlbumId", BelongToAlbum.ToString, "MyPhotos")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The three strings start empty and are handed to FormatedFilePaths. The click-through path it
    ''' produces becomes the preview image source, and the link path becomes the navigate target.
    ''' Page_Load later inspects that target to decide which editing tools apply.
    ''' </summary>
    Private Sub SetLinkPreview(ByVal objPhotoInfo As PhotoInfo, ByVal objAlbumInfo As AlbumInfo)

        Dim strLink As String = ""
        Dim strClickThrough As String = ""
        Dim strDRM As String = ""
        FormatedFilePaths(objPhotoInfo, strLink, strClickThrough, strDRM)


        lnkPreview.Text = "<img border=0 src='" & strClickThrough & "'>"
        lnkPreview.NavigateUrl = strLink
    End Sub

    ''' <summary>
    ''' Shows the attached download and switches between the attach and detach links. It is called
    ''' on first load and again after each upload or detach, so it sets every control it touches in
    ''' both branches.
    ''' </summary>
    Private Sub BindDownload(ByVal objPhotoInfo As PhotoInfo, ByVal objAlbumInfo As AlbumInfo)


        If objPhotoInfo.ResName <> "" Then
            lnkDownload.Text = objPhotoInfo.ResOriginalName
            ' A remote attachment is linked as is. A local file name is resolved under the album's
            ' Downloads folder inside the portal home directory.
            If Utility.IsURL(objPhotoInfo.ResName) Then
                lnkDownload.NavigateUrl = objPhotoInfo.ResName
            Else
                lnkDownload.NavigateUrl = PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/Downloads/" & objPhotoInfo.ResName
            End If

            lnkAttach.Visible = False
            lnkDetach.Visible = True

            ' The upload panel starts hidden on every bind; lnkAttach_Click toggles it open.
            pnlAddDownload.Visible = False
            ' Only photos may have their attachment removed here. Other media types keep the
            ' download link but lose the detach link.
            If objPhotoInfo.MediaType <> MediaType.Photo Then
                lnkDetach.Visible = False
            End If
        Else
            lnkDownload.NavigateUrl = ""
            lnkDownload.Text = Server.HtmlEncode(Localize("NotAvailable"))
            lnkAttach.Visible = True
            lnkDetach.Visible = False

            pnlAddDownload.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' jQuery is registered on every request, postbacks included. All form binding happens only on
    ''' the first request, and postbacks rely on ViewState for the rest.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RegisterScriptLibrary("jQuery.min.js")
        Try

            If Not Page.IsPostBack Then

                ' If the photo or its album is missing, an error is sent to the client and the
                ' rest of the form is left unbound.
                Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)
                If objPhotoInfo Is Nothing Then
                    RegisterClientError(Localize("NoSuchPhoto"))
                    Exit Sub
                End If
                Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

                If objPhotoInfo Is Nothing Or objAlbumInfo Is Nothing Then
                    RegisterClientError(Localize("NoSuchPhoto"))
                    Exit Sub
                End If

                If Not Me.lblPhotoId Is Nothing Then
                    Me.lblPhotoId.Text = objPhotoInfo.ItemId.ToString()
                End If

                lblTitle.Text = Server.HtmlEncode(objPhotoInfo.Title)
                txtTitle.Text = objPhotoInfo.Title
                ctlLink.Url = objPhotoInfo.Link
                txtDescription.Text = objPhotoInfo.Description
                ctlTagPicker.Tags = objPhotoInfo.TagStringForEdit
                chkApproved.Checked = objPhotoInfo.Approved

                SetLinkPreview(objPhotoInfo, objAlbumInfo)
                ' An absolute preview URL means the image is not a local file, so crop, rotate and
                ' album-logo tools are hidden. For local files, the external editor link is hidden
                ' when the host setting holding its API key is empty.
                If Utility.IsURL(lnkPreview.NavigateUrl) Then
                    pnlCrop.Visible = False
                    lnkRotateLeft.Visible = False
                    lnkRotateRight.Visible = False
                    lnkAlbumLogo.Visible = False
                Else
                    If HostSettingsController.GetHostSettings(PortalId, "PicnikAPIKey") = "" Then
                        lnkPicnik.Visible = False
                    End If

                End If

                lblCreatedDate.Text = objPhotoInfo.CreatedDate.ToString
                lblTakenDate.Text = objPhotoInfo.TakenDate.ToString

                ' Stored here so ReturnUrl still knows the album on later postbacks.
                BelongToAlbum = objPhotoInfo.AlbumId
                lblAlbum.Text = objAlbumInfo.Title
                Dim objUser As UserInfo = (New UserController).GetUser(PortalId, objPhotoInfo.CreatedByUser)
                If Not objUser Is Nothing Then lblAuthor.Text = objUser.DisplayName

                ' Parsing the media type back into the enum yields its name, which is used as the
                ' localization resource key.
                lblType.Text = Localize(CType([Enum].Parse(GetType(MediaType), objPhotoInfo.MediaType.ToString), MediaType).ToString)
                ' A width of 0 means no size is known, so the label is hidden. For example, 800 by
                ' 600 shows "(800 * 600)".
                If objPhotoInfo.MediaWidth > 0 Then
                    lblMediaSize.Text = "(" & objPhotoInfo.MediaWidth.ToString() & " * " & objPhotoInfo.MediaHeight.ToString & ")"
                Else
                    lblMediaSize.Visible = False
                End If

                ' Non-photo media hide the link and download rows and instead show the media
                ' source panel. btnSave_Click reads this panel's visibility to choose what to
                ' save.
                If objPhotoInfo.MediaType = MediaType.Photo Then
                    pnlMediaSource.Visible = False
                Else

                    trLink.Visible = False
                    trDownload.Visible = False

                    pnlMediaSource.Visible = True
                    If objPhotoInfo.Src <> "" Then
                        ' The URL box is shown only for a Src that is a URL with no AWS key. Any
                        ' other non-empty Src shows neither box, so saving leaves the source
                        ' alone. An empty Src means embedded content, so the embed code box is
                        ' shown.
                        If Utility.IsURL(objPhotoInfo.Src) And objPhotoInfo.AWS_PhotoKey = "" Then
                            trMediaUrl.Visible = True
                            trMediaEmbedCode.Visible = False
                            txtMediaUrl.Text = objPhotoInfo.Src
                        Else
                            trMediaUrl.Visible = False
                            trMediaEmbedCode.Visible = False
                        End If
                    Else
                        txtEmbedCode.Text = objPhotoInfo.HtmlContent
                        trMediaUrl.Visible = False
                        trMediaEmbedCode.Visible = True
                    End If


                    lnkRotateLeft.Visible = False
                    lnkRotateRight.Visible = False
                    lnkAlbumLogo.Visible = False
                    pnlCrop.Visible = False

                    trTakenDate.Visible = False
                End If

                ' Each confirm text is placed inside a JavaScript string literal. The delete text
                ' comes from the shared resources, and the others come from this control's
                ' LocalResourceFile.
                lnkDelete.Attributes.Add("onClick", "javascript:return confirm('" & _
                DotNetNuke.Services.Localization.Localization.GetString("DeleteItem") & "');")

                lnkRotateLeft.Attributes.Add("onClick", "javascript:return confirm('" & _
                DotNetNuke.Services.Localization.Localization.GetString("RotateItem", LocalResourceFile) & "');")

                lnkRotateRight.Attributes.Add("onClick", "javascript:return confirm('" & _
              DotNetNuke.Services.Localization.Localization.GetString("RotateItem", LocalResourceFile) & "');")

                lnkAlbumLogo.Attributes.Add("onClick", "javascript:return confirm('" & _
              DotNetNuke.Services.Localization.Localization.GetString("AlbumLogo.Help", LocalResourceFile) & "');")

                ' The download row is bound when the photo has an attachment. Without one, it is
                ' bound only when the ShowLinkedDownload setting is on, which lets the user attach
                ' a file; otherwise the row is hidden.
                If objPhotoInfo.ResName <> "" Then
                    BindDownload(objPhotoInfo, objAlbumInfo)
                Else
                    If Not Me(UPGSettingKey_Boolean.ShowLinkedDownload) Then
                        trDownload.Visible = False
                    Else
                        BindDownload(objPhotoInfo, objAlbumInfo)
                    End If
                End If

                ' Without Approval permission the checkbox is disabled. btnSave_Click writes
                ' Approved only while the checkbox is enabled, so the stored value is kept.
                If Not AlbumController.HasPermission(objAlbumInfo, UserInfo, PermissionType.Approval) Then
                    chkApproved.Enabled = False
                End If

                ' Items in RSS albums hide transfer, attach, rotate, logo and approval controls.
                ' The editable link is replaced by a plain read-only hyperlink.
                If objAlbumInfo.IsRss Then
                    pnlTransfer.Visible = False
                    lnkAttach.Visible = False
                    lnkRotateLeft.Visible = False
                    lnkRotateRight.Visible = False
                    lnkAlbumLogo.Visible = False
                    chkApproved.Visible = False
                    chkApproved.Visible = False
                    pnlCtlLink.Visible = False
                    lnkLink.Visible = True
                    lnkLink.Text = objPhotoInfo.Link
                    lnkLink.NavigateUrl = objPhotoInfo.Link
                End If

                ' The dropdown must be filled before MakeSelection can preselect the photo's
                ' current album.
                BindParents()
                MakeSelection(cboParentAlbum, objPhotoInfo.AlbumId.ToString)

                btnMove.Attributes.Add("onClick", "javascript:return confirm('" & Localize("MoveConfirm") & "');")
            End If


        Catch exc As Exception
            ' Any failure while binding is passed to the module's load exception handler instead
            ' of breaking the page.
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try

            ' Nothing is saved when validation fails or no positive PhotoId is present.
            If Not Page.IsValid Or PhotoId <= 0 Then
                Exit Sub
            End If

            Dim objPhotoController As New PhotoController
            ' The record is reloaded from the store on each save, so only the fields edited on
            ' this form change.
            Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)

            ' This mirrors the visibility chosen in Page_Load: a visible media panel means
            ' non-photo media, and the link field applies only to photos.
            If pnlMediaSource.Visible Then
                If trMediaUrl.Visible Then
                    ' The new URL must map to the same media type as the old one. Otherwise the
                    ' old URL is restored in the box, an error is shown and nothing is saved.
                    If Utility.GetURLMediaType(objPhotoInfo.Src) <> Utility.GetURLMediaType(txtMediaUrl.Text) Then
                        txtMediaUrl.Text = objPhotoInfo.Src
                        RegisterClientError(Localize("NoMediaTypeChange"))
                        Exit Sub
                    End If
                    objPhotoInfo.Src = txtMediaUrl.Text
                Else
                    If trMediaEmbedCode.Visible Then
                        objPhotoInfo.HtmlContent = txtEmbedCode.Text
                    End If
                End If
            Else
                objPhotoInfo.Link = ctlLink.Url
            End If

            objPhotoInfo.Title = txtTitle.Text

            Dim strDescription As String
            ' rdoBasic and rdoHtml decide which editor is active. Text from the rich editor is
            ' HTML-decoded before storing.
            If txtDescription.Visible Then
                strDescription = txtDescription.Text
            Else
                strDescription = Server.HtmlDecode(ctlDescription.Text)
            End If

            objPhotoInfo.Description = strDescription
            objPhotoInfo.TagString = ctlTagPicker.Tags

            If chkApproved.Enabled Then
                objPhotoInfo.Approved = chkApproved.Checked
            End If

            ' A replacement thumbnail is generated only when a file with content was posted.
            If Not fileThumbnail.PostedFile Is Nothing Then
                If fileThumbnail.PostedFile.ContentLength > 0 Then
                    Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)
                    Dim strLocation As String = PortalSettings.HomeDirectoryMapPath & objAlbumInfo.ServerPath_Left & _
                 "\thumbs\"

                    Dim strImageResourcePath As String = Server.MapPath("~/Desktopmodules/UltraMediaGallery/images/")
                    Dim MediaTypeFlag As String = ""

                    Dim strMediaType As String = CType([Enum].Parse(GetType(MediaType), objPhotoInfo.MediaType.ToString), MediaType).ToString
                    ' The file-type flag image is named after the Src extension without its dot,
                    ' so "clip.flv" gives "fileflag\flv.png". With no extension, the media type
                    ' name is used instead.
                    If Path.GetExtension(objPhotoInfo.Src) <> "" Then
                        MediaTypeFlag = strImageResourcePath & "fileflag\" & Path.GetExtension(objPhotoInfo.Src).Substring(1) & ".png"
                    Else
                        MediaTypeFlag = strImageResourcePath & "fileflag\" & strMediaType & ".png"
                    End If

                    ' The upload is staged in the system temp folder under a name built from the
                    ' current tick count and the uploaded file's extension.
                    Dim ticks As Long = System.DateTime.Now.Ticks
                    Dim strPhotoFileName As String = ticks.ToString() & Path.GetExtension(fileThumbnail.PostedFile.FileName)
                    Dim strUploadPath As String = Path.Combine(Path.GetTempPath(), strPhotoFileName)

                    ' The old thumbnail is deleted and the new one is written under the same TnSrc
                    ' name, so the record's thumbnail name does not change.
                    File.Delete(strLocation & objPhotoInfo.TnSrc)
                    fileThumbnail.PostedFile.SaveAs(strUploadPath)

                    Dim intTnWidth As Integer = objAlbumInfo.TnWidth
                    Dim intTnHeight As Integer = objAlbumInfo.TnHeight

                    ' Finally removes the staged upload even when thumbnail generation throws.
                    Try
                        FileSystemControllerInstance.GenerateMediaThumbnail(strUploadPath, strLocation & objPhotoInfo.TnSrc, MediaTypeFlag, intTnWidth, intTnHeight)
                    Finally
                        File.Delete(strUploadPath)
                    End Try

                End If
            End If

            PhotoController.Update(FileSystemControllerInstance, objPhotoInfo)
            Response.Redirect(ReturnUrl())

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Discards all edits; nothing is written before the redirect.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(ReturnUrl())
    End Sub

    ''' <summary>
    ''' The client-side confirm was attached in Page_Load; this runs only after the user accepts it.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Try

            PhotoController.Delete(FileSystemControllerInstance, PhotoId)
            Response.Redirect(ReturnUrl())

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the album logo from this photo at the sizes in the module settings, then saves the
    ''' album. The success message is sent through the client error channel.
    ''' </summary>
    Private Sub btnAlbumLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAlbumLogo.Click
        Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)
        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

        FileSystemControllerInstance.AttachLogo(objAlbumInfo, objPhotoInfo, Me(UPGSettingKey_Int.AlbumLogoWidth), Me(UPGSettingKey_Int.AlbumLogoHeight))
        AlbumController.Update(FileSystemControllerInstance, objAlbumInfo)

        RegisterClientError(DotNetNuke.Services.Localization.Localization.GetString("SuccessfullySent", LocalResourceFile))
    End Sub

    ''' <summary>
    ''' One handler serves both links: Rotate270 turns left by default, and Rotate90 is used when
    ''' the sender is the right link. The preview is rebound so the rotated image shows in the same
    ''' postback.
    ''' </summary>
    Private Sub lnkRotateLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRotateLeft.Click, lnkRotateRight.Click
        Dim rotateType As RotateFlipType = RotateFlipType.Rotate270FlipNone
        If CType(sender, LinkButton).ID = lnkRotateRight.ID Then rotateType = RotateFlipType.Rotate90FlipNone
        Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)
        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

        PhotoController.Rotate(FileSystemControllerInstance, objPhotoInfo, objAlbumInfo, rotateType)

        SetLinkPreview(objPhotoInfo, objAlbumInfo)

    End Sub

    ''' <summary>
    ''' Each click flips the upload panel between shown and hidden.
    ''' </summary>
    Private Sub lnkAttach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttach.Click
        pnlAddDownload.Visible = Not pnlAddDownload.Visible
    End Sub

    ''' <summary>
    ''' A missing or empty upload is ignored. Otherwise AddDownload attaches the file to the record,
    ''' the record is saved and the download row is rebound.
    ''' </summary>
    Private Sub lnkUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpload.Click

        If fileDownload.PostedFile Is Nothing Then
            Exit Sub
        End If

        If fileDownload.PostedFile.ContentLength < 1 Then
            Exit Sub
        End If

        Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)

        FileSystemControllerInstance.AddDownload(objPhotoInfo, fileDownload.PostedFile)
        PhotoController.Update(FileSystemControllerInstance, objPhotoInfo)
        BindDownload(objPhotoInfo, AlbumController.Get(objPhotoInfo.AlbumId))

    End Sub

    ''' <summary>
    ''' The photo is reloaded after the update so the rebinding reflects what was actually stored.
    ''' </summary>
    Private Sub lnkDetach_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDetach.Click
        Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)

        FileSystemControllerInstance.DeleteDownload(objPhotoInfo)
        PhotoController.Update(FileSystemControllerInstance, objPhotoInfo)

        objPhotoInfo = PhotoController.Get(PhotoId)
        BindDownload(objPhotoInfo, AlbumController.Get(objPhotoInfo.AlbumId))
    End Sub

    ''' <summary>
    ''' Sends the user to an external image-editing service. The input is the absolute preview URL,
    ''' and the callback is Snipshot.aspx with the portal and the PhotoId passed through
    ''' MD5.EncryptString. The return address is ReturnUrl, made absolute when needed.
    ''' </summary>
    Private Sub lnkSnipshot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSnipshot.Click

        Dim strDomain As String = GetDomain()
        Dim ReturnToUrl As String = ReturnUrl()
        If Not Utility.IsURL(ReturnToUrl) Then
            ReturnToUrl = strDomain & ReturnToUrl
        End If

        ' Encoded square brackets (%5b, %5d) and plus signs are percent-encoded a second time
        ' before being placed in the query.
        Dim strUrl As String = "http://services.snipshot.com/?snipshot_input=" & Utility.UrlEncode(strDomain & Me.lnkPreview.NavigateUrl).Replace("%5b", "%255b").Replace("%5d", "%255d") & _
        "&snipshot_callback=" & Utility.UrlEncode(strDomain & ResolveUrl("Snipshot.aspx?PortalId=" & PortalId.ToString & "&PhotoId=" & MD5.EncryptString(PhotoId.ToString))).Replace("+", "%2520") & _
        "&snipshot_output=photo&snipshot_callback_redirect=" & Utility.UrlEncode(ReturnToUrl)

        Response.Redirect(strUrl)
    End Sub

    ''' <summary>
    ''' Uses the same request shape as lnkSnipshot_Click, adding the API key read from host
    ''' settings. The service returns through the same Snipshot.aspx callback.
    ''' </summary>
    Private Sub lnkPicnik_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPicnik.Click
        Dim strDomain As String = GetDomain()
        Dim ReturnToUrl As String = ReturnUrl()
        If Not Utility.IsURL(ReturnToUrl) Then
            ReturnToUrl = strDomain & ReturnToUrl
        End If

        Dim strApiKey As String = HostSettingsController.GetHostSettings(PortalId, "PicnikAPIKey")

        Dim strUrl As String = "http://www.picnik.com/service/?_apikey=" & strApiKey & "&_import=" & Utility.UrlEncode(strDomain & Me.lnkPreview.NavigateUrl) & _
        "&_export=" & Utility.UrlEncode(strDomain & ResolveUrl("Snipshot.aspx?PortalId=" & PortalId.ToString & "&PhotoId=" & MD5.EncryptString(PhotoId.ToString))).Replace("+", "%2520") & _
        "&_export_field=photo&_redirect=" & Utility.UrlEncode(ReturnToUrl)

        Response.Redirect(strUrl)
    End Sub

    ''' <summary>
    ''' Shared by both radio buttons. Switching to the rich editor copies the plain text into it,
    ''' but switching back does not copy edits from the rich editor.
    ''' </summary>
    Private Sub rdoBasic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoBasic.CheckedChanged, rdoHtml.CheckedChanged
        If sender Is Me.rdoBasic Then
            pnlTextEditor.Visible = False
            txtDescription.Visible = True
        Else
            pnlTextEditor.Visible = True
            ctlDescription.Text = txtDescription.Text
            txtDescription.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Moves the photo to the album selected in the dropdown. It exits silently when the photo or
    ''' either album is missing, the target is the current album, or the target has sub-albums.
    ''' </summary>
    Private Sub btnMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMove.Click

        Dim intParentId As Integer = Utility.SafeParse(cboParentAlbum.SelectedValue)

        Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)

        If objPhotoInfo Is Nothing Then
            Exit Sub
        End If

        If objPhotoInfo.AlbumId = intParentId Then
            Exit Sub
        End If

        Dim objCurrentAlbum As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)
        Dim objNewAlbum As AlbumInfo = AlbumController.Get(intParentId)

        If objPhotoInfo Is Nothing Or objCurrentAlbum Is Nothing Or objNewAlbum Is Nothing Then
            Exit Sub
        End If

        If objNewAlbum.SubAlbums > 0 Then
            Exit Sub
        End If


        ' The thumbnail name falls back to Src when no separate thumbnail is recorded.
        Dim strTn As String = objPhotoInfo.TnSrc
        Dim strSrc As String = objPhotoInfo.Src
        If strTn = "" Then
            strTn = strSrc
        End If

        ' Only local files are moved between the album folders. If the thumbnail move fails,
        ' nothing has changed yet, so the move is abandoned.
        If Not Utility.IsURL(strTn) Then
            Try
                File.Move(PortalSettings.HomeDirectoryMapPath & objCurrentAlbum.ServerPath & "\thumbs\" & strTn, PortalSettings.HomeDirectoryMapPath & objNewAlbum.ServerPath & "\thumbs\" & strTn)
            Catch exc As Exception
                Exit Sub
            End Try

        End If

        ' If moving the source file fails, the already moved thumbnail is moved back before the
        ' error is reported, so the files stay matched to the unchanged record.
        If Not strSrc = "" And Not Utility.IsURL(strSrc) Then
            Try
                File.Move(PortalSettings.HomeDirectoryMapPath & objCurrentAlbum.ServerPath & "\" & strSrc, PortalSettings.HomeDirectoryMapPath & objNewAlbum.ServerPath & "\" & strSrc)
            Catch exc As Exception
                If Not Utility.IsURL(strTn) Then
                    File.Move(PortalSettings.HomeDirectoryMapPath & objNewAlbum.ServerPath & "\thumbs\" & strTn, PortalSettings.HomeDirectoryMapPath & objCurrentAlbum.ServerPath & "\thumbs\" & strTn)
                End If
                ProcessModuleLoadException(Me, exc)
                Exit Sub
            End Try
        End If


        ' The record is moved only after its files are in place. Redirecting to the raw URL then
        ' reloads the page with fresh state.
        PhotoController.TransferPhoto(FileSystemControllerInstance, objPhotoInfo, objNewAlbum)

        Response.Redirect(Request.RawUrl)

    End Sub

End Class
