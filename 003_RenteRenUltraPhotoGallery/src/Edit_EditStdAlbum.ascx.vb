Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.IO
Imports System.Drawing

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.UI.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Mail
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Framework

''' <summary>
''' Edit form for one album. On the first GET it fills every control from the stored album record.
''' Button handlers then save, delete or cancel, and attach or detach the album's audio and logo.
''' Each handler reloads the album by AlbumId instead of relying on page state. The callback handler
''' serves the owner-name autocomplete.
''' </summary>
Public MustInherit Class EditStdAlbum
    Inherits UPGControlBase
    Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler

#Region " Private Functions "

    ''' <summary>
    ''' Fills lstParentAlbums depth-first with albums that can become the parent. The "-1" root
    ''' entry is added only on the top call (intparentId &lt;= 0). An album that holds photos or is
    ''' an RSS album is skipped together with its whole subtree. The album being edited is also
    ''' skipped, and recursion never descends into it, so none of its own descendants can be offered
    ''' as its parent.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        If intparentId <= 0 Then
            'We are at the root. Also add the root to the dropdown list
            lstParentAlbums.Items.Add(New ListItem("<" & Localize("NoParentAlbum") & ">", "-1"))
        End If
        Dim objAlbums As ArrayList = ListAlbum(ModuleId, intparentId, Me.UserId)
        Dim i As Integer
        For i = 0 To objAlbums.Count - 1
            Dim objAlbum As AlbumInfo = CType(objAlbums(i), AlbumInfo)
            'Prevent adding itself to the list
            If objAlbum.ItemId <> currentAlbumId And objAlbum.ParentId <> currentAlbumId Then
                'Only add album which does not have photos here, externals or subalbums
                If objAlbum.Photos = 0 And objAlbum.IsRss = False Then
                    ' Four dashes per nesting level, so a level-2 album shows as "--------Title".
                    ' Substring raises ArgumentOutOfRangeException once intLevel * 4 exceeds the
                    ' length of the dash literal.
                    Dim indent As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                    Me.lstParentAlbums.Items.Add(New ListItem(indent & objAlbum.Title, objAlbum.ItemId.ToString()))
                    ' Recursing only when SubAlbums > 0 avoids a ListAlbum query for leaf albums;
                    ' children are appended right after their parent, which produces the indented
                    ' tree order.
                    If objAlbum.SubAlbums > 0 Then BindParentAlbums(objAlbum.ItemId, currentAlbumId, intLevel + 1)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' With an S3 key present, Logo is already a complete URL. Otherwise the thumbnail is under
    ''' HomeDirectory + ServerPath_Left + "/tn/". A set logo shows the remove button and hides the
    ''' upload panel; no logo shows the question-mark placeholder and the upload panel instead.
    ''' </summary>
    Private Sub BindLogo(ByVal objAlbumInfo As AlbumInfo)
        If objAlbumInfo.Logo <> "" Then
            If objAlbumInfo.AWS_LogoKey <> "" Then
                Me.imgLogo.ImageUrl = objAlbumInfo.Logo
            ElseIf objAlbumInfo.Logo <> "" Then
                Me.imgLogo.ImageUrl = Me.PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/tn/" & objAlbumInfo.Logo
            End If
            Me.cmdRemoveTn.Visible = True
            Me.pnlUploadLogo.Visible = False
        Else
            Me.imgLogo.ImageUrl = "images/questionmark.gif"
            Me.cmdRemoveTn.Visible = False
            Me.pnlUploadLogo.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' With an S3 key, Audio is used directly as the link URL. In local mode the URL is built from
    ''' HomeDirectory + ServerPath + "/mp3/". The link text is the file name part of Audio in both
    ''' cases. With no audio only the upload panel is shown.
    ''' </summary>
    Private Sub BindMp3(ByVal objAlbumInfo As AlbumInfo)
        If objAlbumInfo.AWS_AudioKey <> "" Then
            'S3 mode
            pnlCurrentMp3.Visible = True
            pnlUploadMp3.Visible = False
            txtAudioCaption.Text = objAlbumInfo.AudioCaption
            lnkBgSound.Text = System.IO.Path.GetFileName(objAlbumInfo.Audio)
            lnkBgSound.NavigateUrl = objAlbumInfo.Audio
        ElseIf objAlbumInfo.Audio <> "" Then
            'Local mode
            pnlCurrentMp3.Visible = True
            pnlUploadMp3.Visible = False

            txtAudioCaption.Text = objAlbumInfo.AudioCaption
            lnkBgSound.Text = System.IO.Path.GetFileName(objAlbumInfo.Audio)
            lnkBgSound.NavigateUrl = Me.PortalSettings.HomeDirectory & objAlbumInfo.ServerPath & "/mp3/" & objAlbumInfo.Audio
        Else
            'No Mp3
            pnlCurrentMp3.Visible = False
            pnlUploadMp3.Visible = True
        End If
    End Sub

    'Summarize advanced options into plain text
    Private Sub SummarizeAdvancedOptions()
        ' Builds an HTML ordered list for lblAdvancedOptions from the current control values, not
        ' from the album record. It must therefore run after the controls are bound and their
        ' visibility is set, which is why Page_Load calls it last.
        Dim output As New StringBuilder()

        output.Append("<ol>")
        output.Append("<li>" & Localize("RootFolder") & ": <span class='UMGKeyword'>" & txtServerFolder.Text & "</span>.</li>")
        ' The sync line appears only for a positive interval, e.g. 15 renders as "... 15
        ' minutes.".
        If Me.Settings(UPGSettingKey_Int.AutoSyncInterval) > 0 Then
            output.Append("<li>" & Localize("AutoSyncEvery") & " <span class='UMGKeyword'>" & Me.Settings(UPGSettingKey_Int.AutoSyncInterval).ToString & "</span> " & Localize("minutes") & ".</li>")
        End If

        If chkAutoResizing.Checked Then
            output.Append("<li>" & Localize("MaximumImageResolution") & ": <span class='UMGKeyword'>" & txtMaxPhotoWidth.Text & " x " & txtMaxPhotoHeight.Text & "</span>, " & Localize("ResizedDown") & ".</li>")
        Else
            output.Append("<li>" & Localize("MaximumImageResolution") & Localize("IsUnlimited") & ".</li>")
        End If
        output.Append("<li>" & Localize("ThumbnailResolution") & ": <span class='UMGKeyword'>" & txtThumbnailWidth.Text & " x " & txtThumbnailHeight.Text & "</span>.</li>")

        If Me.Settings(UPGSettingKey_Boolean.FixedThumbnailSize) Then
            output.Append("<li>" & Localize("MayBeCropped") & ".</li>")
        End If

        If chkNeedApproval.Checked Then
            output.Append("<li><span class='UMGKeyword'>" & Localize("Approval") & "</span> " & Localize("Enabled") & ".</li>")
        End If

        ' Page_Load hides trOwner outside Normal mode, so the owner line appears only there.
        If Me.trOwner.Visible Then
            output.Append("<li><span class='UMGKeyword'>" & txtUserName.Text & "</span> " & Localize("OwnsThisAlbum") & ".</li>")
        End If

        Dim viewRoles, composeRoles, approvalRoles, fullRoles As String
        If Me.trViewRoles.Visible Then
            viewRoles = GetRolesForDisplay(RolePicker3.Roles)
            If viewRoles <> "" Then
                output.Append("<li><span class='UMGKeyword'>" & viewRoles & "</span> " & Localize("HaveViewPermission") & ".</li>")
            End If
        End If
        'Only show items below if we have roles to be added and we operate in normal running mode
        If Me.trAddRoles.Visible = True Then
            ' The compose, approval and full-permission lines share the trAddRoles visibility
            ' test; each line is emitted only when its picker holds at least one role.
            composeRoles = GetRolesForDisplay(RolePicker1.Roles)
            If composeRoles <> "" Then _
                output.Append("<li><span class='UMGKeyword'>" & composeRoles & "</span> " & Localize("HaveAddPermission") & ".</li>")
            approvalRoles = GetRolesForDisplay(RolePicker4.Roles)
            If approvalRoles <> "" Then _
                output.Append("<li><span class='UMGKeyword'>" & approvalRoles & "</span> " & Localize("HaveApprovalPermission") & ".</li>")
            fullRoles = GetRolesForDisplay(RolePicker2.Roles)
            If fullRoles <> "" Then _
                output.Append("<li><span class='UMGKeyword'>" & fullRoles & "</span> " & Localize("HaveFullPermission") & ".</li>")

        End If

        output.Append("</ol>")
        Me.lblAdvancedOptions.Text = output.ToString
    End Sub

    ''' <summary>
    ''' Strips at most one leading and one trailing comma, keeping inner separators:
    ''' ",Admins,Users," becomes "Admins,Users". A Nothing argument would throw on StartsWith.
    ''' </summary>
    Private Function GetRolesForDisplay(ByVal roles As String) As String
        If roles.StartsWith(",") = True Then roles = roles.Substring(1)
        If roles.EndsWith(",") = True Then roles = roles.Substring(0, roles.Length - 1)
        Return roles
    End Function
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region " Data Binders "


    ''' <summary>
    ''' Runs before Load, so the header control has its ID and module configuration before any of
    ''' its own load logic runs.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        Me.ctlHeader.ID = "Header"
        Me.ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' The role pickers are configured on every request, postbacks included, before the IsPostBack
    ''' test, so their IDs stay stable across round trips. Binding happens only on the first GET.
    ''' The early Returns inside the Try exit the whole method, so the client-script registration at
    ''' the end is skipped when the album is missing.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.RolePicker1.ID = "ucRolePicker" 'This is required to correctly initialize assignment between popup buttons and roles
            Me.RolePicker1.ModuleConfiguration = ModuleConfiguration
            Me.RolePicker2.ID = "ucRolePicker2"
            Me.RolePicker2.ModuleConfiguration = ModuleConfiguration
            Me.RolePicker3.ID = "ucRolePicker3"
            Me.RolePicker3.ModuleConfiguration = ModuleConfiguration
            Me.RolePicker4.ModuleConfiguration = ModuleConfiguration
            ' Approval roles never get a default; only roles stored on the album are shown.
            RolePicker4.DefaultRoles = "" 'Always default to empty.
            If Not Page.IsPostBack Then
                If Me.AlbumId <= 0 Then Return 'Nothing to do here
                Dim album As AlbumInfo = AlbumController.Get(Me.AlbumId)
                If album Is Nothing Then Return
                ' The parent dropdown exists only for providers with nested albums; the album's
                ' current ParentId is preselected, and "-1" matches the root entry.
                If Me.PreferedPresentation(UserId).ProviderInstance.SupportMultipleAlbums = RenteRen.UltraPhotoGallery.MultipleAlbumsSupport.Nested Then
                    BindParentAlbums(0, album.ItemId, 0)
                    MakeSelection(lstParentAlbums, album.ParentId.ToString)
                Else
                    Me.trParentAlbums.Visible = False
                End If

                If Me.PreferedPresentation(UserId).ProviderInstance.SupportBackgroundMusic = True Then
                    pnlBackgroundMusic.Visible = True
                Else
                    pnlBackgroundMusic.Visible = False
                End If

                ' Albums that contain subalbums link to the album list; others link to the media
                ' manager.
                If album.SubAlbums > 0 Then
                    Me.lnkSeeMedias.NavigateUrl = Me.EditUrl("AlbumId", album.ItemId.ToString(), "Albums")
                Else
                    Me.lnkSeeMedias.NavigateUrl = Me.EditUrl("AlbumId", album.ItemId.ToString(), "Manage")
                End If

                lblLastModifiedDate.Text = album.LastModifiedDate.ToString
                Me.lblCreatedDate.Text = album.CreatedDate.ToString

                ' When creator and owner differ, both names are shown as "creator / owner".
                If album.CreatedByUser <> album.Owner Then
                    lblAuthor.Text = Utility.GetUserName(album.CreatedByUser, PortalId) & " / " & Utility.GetUserName(album.Owner, PortalId)
                Else
                    lblAuthor.Text = Utility.GetUserName(album.CreatedByUser, Me.PortalId)
                End If

                ' Photos take precedence over subalbums: 0 photos and 3 subalbums gives "3
                ' subalbums"; neither gives the localized "empty".
                If album.Photos > 0 Then
                    Me.lblMedias.Text = album.Photos.ToString() & " " & Localize("items")
                Else
                    If album.SubAlbums > 0 Then
                        Me.lblMedias.Text = album.SubAlbums.ToString() & " " & Localize("subalbums")
                    Else
                        Me.lblMedias.Text = Localize("empty")
                    End If
                End If

                Me.lblAlbumId.Text = album.ItemId.ToString()
                Me.txtDescription.Text = album.Description
                ' The box holds the full path under the portal home directory; btnSave_Click later
                ' requires that prefix and strips it again. Once the album has photos the box is
                ' disabled.
                txtServerFolder.Text = PortalSettings.HomeDirectory & album.ServerPath_Left
                If album.Photos > 0 Then txtServerFolder.Enabled = False

                BindMp3(album)

                Me.lblTitle.Text = HttpUtility.HtmlEncode(album.Title)
                Me.txtTitle.Text = album.Title
                txtThumbnailWidth.Text = album.TnWidth.ToString
                txtThumbnailHeight.Text = album.TnHeight.ToString
                chkNeedApproval.Checked = album.NeedApproval
                BindLogo(album)

                ' With auto-resizing off, the size boxes are prefilled with the provider's maximum
                ' for the gallery dimensions. They are saved only if the box is checked at save
                ' time.
                If album.AutoResizing Then
                    chkAutoResizing.Checked = True
                    txtMaxPhotoWidth.Text = album.MaxPhotoWidth.ToString
                    txtMaxPhotoHeight.Text = album.MaxPhotoHeight.ToString
                Else
                    chkAutoResizing.Checked = False
                    Dim sz As Size = Me.PreferedPresentation(UserId).ProviderInstance.GetMaxPhotoSize(New Size(GalleryWidth, GalleryHeight), Me)
                    txtMaxPhotoWidth.Text = sz.Width.ToString
                    txtMaxPhotoHeight.Text = sz.Height.ToString
                End If

                RolePicker1.Roles = album.ComposeRoles
                RolePicker2.Roles = album.ModerationRoles
                RolePicker3.Roles = album.ViewRoles
                RolePicker4.Roles = album.ApprovalRoles
                Dim deleteMessage As String = ""
                ' Deleting requires a permission above Read or ownership of the album. With photos
                ' present, the localized warning has [PHOTOS] replaced by the count, e.g. 12. The
                ' "\n\n" is a literal backslash-n pair that becomes a line break once inside the
                ' JavaScript confirm string.
                If Me.UserPermission > PermissionCode.Read Or album.Owner = Me.UserId Then
                    If album.Photos > 0 Then
                        Dim pattern As String = DotNetNuke.Services.Localization.Localization.GetString("PhotoExisted", LocalResourceFile)
                        Dim tmp As String = pattern.Replace("[PHOTOS]", album.Photos.ToString)
                        deleteMessage &= tmp & "\n\n"
                    End If
                Else
                    'Hide delete button if user does not have edit permission
                    lnkDelete.Visible = False
                End If

                ' The owner box uses the same "username(email)" form that the autocomplete
                ' callback returns.
                Dim usr As Users.UserInfo = Users.UserController.GetUser(PortalId, album.Owner, True)
                If Not usr Is Nothing Then txtUserName.Text = usr.Username & "(" & usr.Email & ")"

                If DefaultAlbum = AlbumId Then
                    chkDefaultAlbum.Checked = True
                End If

                ' An album with child albums cannot be deleted; lnkDelete_Click repeats this test
                ' on the server.
                Dim objGetAlbums As ArrayList = AlbumController.List(ModuleId, AlbumId)
                If objGetAlbums.Count > 0 Then
                    'Do not allow albums with subalbums to be deleted
                    lnkDelete.Visible = False
                End If
                If Not IsEditable Then
                    trServerFolder.Visible = False
                End If
                If Not Me.Settings(UPGSettingKey_Boolean.ViewPermission) Then trViewRoles.Visible = False
                ' Outside Normal mode, all permission and owner rows are hidden, and auto-resizing
                ' is forced on and locked. The size and folder boxes are locked too. In Community
                ' mode the default-album box is offered only to editors.
                If Me.GalleryMode <> RunMode.Normal Then
                    trAddRoles.Visible = False
                    trViewRoles.Visible = False
                    trManageRoles.Visible = False
                    trApprovalRoles.Visible = False
                    trOwner.Visible = False
                    chkNeedApproval.Visible = False
                    If Me.GalleryMode = RunMode.Community Then chkDefaultAlbum.Visible = Me.IsEditable
                    chkAutoResizing.Checked = True
                    chkAutoResizing.Enabled = False
                    txtMaxPhotoWidth.Enabled = False
                    txtMaxPhotoHeight.Enabled = False
                    txtServerFolder.Enabled = False
                End If
                ' If the host setting cannot be read, the list stays empty and mp3 upload is
                ' disabled. Wrapping it in commas makes the test match whole entries only:
                ' "jpg,mp3,gif" becomes ",jpg,mp3,gif," and matches, while "mp34" would not. The
                ' comparison is case-sensitive.
                Dim FileExtensions As String = ""
                Try
                    FileExtensions = CType(HostSettings("FileExtensions"), String)
                Catch es As Exception
                End Try
                FileExtensions = "," & FileExtensions & ","
                If FileExtensions.IndexOf(",mp3,") < 0 Then
                    'mp3 is not enabled
                    btnUploadMusic.Enabled = False
                End If
                ' Without a current audio link there is nothing to remove.
                If lnkBgSound.Text = "" Then cmdRemoveMusic.Visible = False

                ' Returning false from confirm cancels the postback, so declining leaves the album
                ' untouched.
                deleteMessage &= DotNetNuke.Services.Localization.Localization.GetString("DeleteItem")
                lnkDelete.Attributes.Add("onClick", "javascript:return confirm('" & deleteMessage & "');")
                ' Called last so the summary reflects the final visibility and values set above.
                SummarizeAdvancedOptions()
            End If
        Catch exc As Exception ' Module failed to load
            ' Any failure during binding is handed to the platform's module-load exception
            ' handling instead of breaking the page.
            ProcessModuleLoadException(Me, exc)
        End Try

        ' Autocomplete support for the owner box is registered on every request, including
        ' postbacks, provided the browser supports DHTML. The client variables carry this
        ' control's ClientID and the "no users" text; the lookup itself is answered by
        ' RaiseClientAPICallbackEvent.
        If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
            RegisterScriptLibrary("AutoComplete.js")
            RegisterScriptLibrary("UserNameAutoComplete.js")
            txtUserName.Attributes.Add("onkeyup", "autoComplete(this)")
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
            ClientAPI.RegisterClientVariable(Page, "meClientId", "EditStdAlbum " & ClientID, True)
            ClientAPI.RegisterClientVariable(Page, "itemNotFound", Localize("NoUsersFound"), True)
        End If
    End Sub

    ''' <summary>
    ''' Loads the stored album and applies the form values. The server path is validated before the
    ''' album is changed or anything is written. The album is then saved, the default-album setting
    ''' adjusted and the module's permission cache entry dropped, before redirecting to the album
    ''' list.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Not Page.IsValid Then Return
        Dim objAlbum As AlbumInfo = AlbumController.Get(AlbumId)
        ' The parent is changed only when the dropdown is visible, i.e. for nested-album
        ' providers.
        If lstParentAlbums.Visible = True Then _
            objAlbum.ParentId = Utility.SafeParse(lstParentAlbums.SelectedValue)

        Dim basefolder As String = Me.PortalSettings.HomeDirectory
        ' The folder must stay under the portal home directory; otherwise an error is shown and
        ' nothing is saved.
        If Not txtServerFolder.Text.StartsWith(basefolder) Then
            RegisterClientError_Ajax(Localize("InvalidServerPath"))
            Return
        End If

        ' With home "/Portals/0/" and the text "/Portals/0/Gallery/Trips", relPath is
        ' "Gallery\Trips". Any segment made only of two or more dots (after trimming) is rejected,
        ' so "Gallery/../x" fails. "." and "a..b" pass, because trimming dots from "a..b" leaves
        ' "ab".
        Dim relPath As String = txtServerFolder.Text.Substring(basefolder.Length).Replace("/", "\")
        For Each seg As String In relPath.Split("\"c)
            Dim t As String = seg.Trim()
            If t.Length >= 2 AndAlso t.Trim("."c) = "" Then
                RegisterClientError_Ajax(Localize("InvalidServerPath"))
                Return
            End If
        Next
        objAlbum.ServerPath = relPath
        objAlbum.Description = txtDescription.Text
        objAlbum.AudioCaption = txtAudioCaption.Text
        objAlbum.Title = txtTitle.Text
        objAlbum.TnWidth = Utility.SafeParse(txtThumbnailWidth.Text)
        objAlbum.TnHeight = Utility.SafeParse(txtThumbnailHeight.Text)
        ' Permission fields are written only in Normal mode; other modes force approval off and
        ' keep the stored roles. View roles are written only when the ViewPermission setting is
        ' on.
        If Me.GalleryMode = RunMode.Normal Then
            objAlbum.NeedApproval = chkNeedApproval.Checked
            objAlbum.ComposeRoles = RolePicker1.Roles
            objAlbum.ModerationRoles = RolePicker2.Roles
            objAlbum.ApprovalRoles = RolePicker4.Roles
            If Settings(UPGSettingKey_Boolean.ViewPermission) Then objAlbum.ViewRoles = RolePicker3.Roles
        Else
            objAlbum.NeedApproval = False
        End If

        ' The owner changes only when the "selectedItem" client variable parses to a positive id
        ' in Normal mode; otherwise the stored owner is kept.
        Dim iSelectedItem As Integer = Utility.SafeParse(ClientAPI.GetClientVariable(Me.Page, "selectedItem"))
        If iSelectedItem > 0 AndAlso Me.GalleryMode = RunMode.Normal Then
            objAlbum.Owner = iSelectedItem
        End If
        ' Zero width and height are stored when auto-resizing is unchecked.
        If chkAutoResizing.Checked = True Then
            objAlbum.MaxPhotoWidth = Utility.SafeParse(txtMaxPhotoWidth.Text)
            objAlbum.MaxPhotoHeight = Utility.SafeParse(txtMaxPhotoHeight.Text)
        Else
            objAlbum.MaxPhotoHeight = 0
            objAlbum.MaxPhotoWidth = 0
        End If

        AlbumController.Update(Me.FileSystemControllerInstance, objAlbum)

        ' Checking the box makes this album the default; unchecking it clears the default (-1)
        ' only if this album was the default, so another album's default status is left alone.
        If chkDefaultAlbum.Checked Then
            'We like to make this album be the default one or null
            DefaultAlbum = objAlbum.ItemId
        ElseIf DefaultAlbum = objAlbum.ItemId Then
            'The album is no longer being the default album
            DefaultAlbum = -1 'Unset default value
        End If

        ' The cached permission data for this module is dropped so the next lookup does not reuse
        ' the entry cached before these role changes.
        DotNetNuke.UI.Utilities.DataCache.RemoveCache("UPGPermissionCenter_" & ModuleId.ToString)
        Response.Redirect(Me.EditUrl("Albums"))
    End Sub

    ''' <summary>
    ''' Repeats the existence, permission and subalbum checks from Page_Load on the server, so
    ''' hiding the link is not the only guard. Failing any check returns silently without deleting.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Dim album As AlbumInfo = AlbumController.Get(AlbumId)
        If album Is Nothing Then Return
        If Not (Me.UserPermission > PermissionCode.Read Or album.Owner = Me.UserId) Then Return
        If AlbumController.List(ModuleId, AlbumId).Count > 0 Then Return
        AlbumController.Delete(Me.FileSystemControllerInstance, AlbumId)
        Response.Redirect(Me.EditUrl("Albums"))
    End Sub

    ''' <summary>
    ''' Leaves without saving; uploads or removals already done by the other buttons remain stored.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(Me.EditUrl("Albums"))
    End Sub

    ''' <summary>
    ''' DetachAudio changes the album object and QuickUpdate persists it. Clearing the link text
    ''' first lets BindMp3 redraw the panels from the album's remaining audio fields.
    ''' </summary>
    Private Sub cmdRemoveMusic_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemoveMusic.Click
        Dim album As AlbumInfo = AlbumController.Get(AlbumId)
        Me.FileSystemControllerInstance.DetachAudio(album)
        AlbumController.QuickUpdate(album)
        lnkBgSound.Text = ""
        BindMp3(album)
    End Sub

    ''' <summary>
    ''' Same detach, persist and rebind sequence as the music removal, applied to the album logo.
    ''' </summary>
    Private Sub cmdRemoveTn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveTn.Click
        Dim objAlbum As AlbumInfo = AlbumController.Get(AlbumId)
        Me.FileSystemControllerInstance.DetachLogo(objAlbum)
        AlbumController.QuickUpdate(objAlbum)
        BindLogo(objAlbum)
    End Sub

    ''' <summary>
    ''' Acts only when a non-empty file was posted. AttachAudio returns "" on success, and the album
    ''' is persisted only then; any other string is shown as the error and nothing is saved.
    ''' </summary>
    Private Sub btnUploadMusic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUploadMusic.Click
        If Not (fileMusic.PostedFile Is Nothing) Then
            If fileMusic.PostedFile.ContentLength > 0 Then
                'There is an file to upload

                Dim album As AlbumInfo = AlbumController.Get(AlbumId)
                Dim msg As String = Me.FileSystemControllerInstance.AttachAudio(album, fileMusic.PostedFile)
                If msg = "" Then
                    AlbumController.QuickUpdate(album)
                    BindMp3(album)
                Else
                    RegisterClientError_Ajax(msg)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The logo is attached with the module's configured logo width and height. As with audio, the
    ''' album is saved only when the returned message is empty.
    ''' </summary>
    Private Sub btnUploadLogo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUploadLogo.Click
        If Not (fileLogo.PostedFile Is Nothing) Then
            If fileLogo.PostedFile.ContentLength > 0 Then
                'There is an file to upload

                Dim album As AlbumInfo = AlbumController.Get(AlbumId)

                Dim msg As String = Me.FileSystemControllerInstance.AttachLogo(album, fileLogo.PostedFile, Me.Settings(UPGSettingKey_Int.AlbumLogoWidth), Me.Settings(UPGSettingKey_Int.AlbumLogoHeight))
                If msg = "" Then
                    AlbumController.QuickUpdate(album)
                    BindLogo(album)
                Else
                    RegisterClientError_Ajax(msg)
                End If
            End If
        End If


    End Sub

#End Region

#Region " Public Functions "

    'OK, making callback
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        ' Owner search is served only in Normal mode, matching the owner row that Page_Load hides
        ' elsewhere.
        If Me.GalleryMode <> RunMode.Normal Then Return ""
        Dim objUsers As ArrayList = AlbumController.SearchUsers(PortalId, eventArgument)
        Dim result As String = ""
        Dim i As Integer
        For i = 0 To objUsers.Count - 1
            Dim user As Users.UserInfo = CType(objUsers(i), Users.UserInfo)
            If result <> "" Then
                result &= "|"
            End If
            ' Entries are joined by "|", each in the form "username(email)%userid", so the client
            ' can split off the numeric id after "%".
            result &= user.Username & "(" & user.Email & ")%" & user.UserID.ToString
            ' The test runs after the entry is appended, so the loop stops at i = 51 and at most
            ' 52 users are returned.
            If i > 50 Then Exit For
        Next
        Return result
    End Function

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The UserComparer Class provides a custom comparer for sorting Users
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class UserComparer
        Implements IComparer

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' The Compare method compares two users by Name.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim name1 As String
            Dim name2 As String

            ' Each argument is cast to UserRoleInfo first (FullName) and to UserInfo on failure
            ' (DisplayName), so a list may mix both types. An object of neither type makes the
            ' second cast throw out of Compare.
            Try
                Dim userName1 As Users.UserRoleInfo
                userName1 = CType(a, Users.UserRoleInfo)
                name1 = userName1.FullName
            Catch exc As Exception
                Dim userName1 As DotNetNuke.Entities.Users.UserInfo
                userName1 = CType(a, DotNetNuke.Entities.Users.UserInfo)
                name1 = userName1.DisplayName
            End Try
            Try
                Dim userName2 As Users.UserRoleInfo
                userName2 = CType(b, Users.UserRoleInfo)
                name2 = userName2.FullName
            Catch exc As Exception
                Dim userName2 As DotNetNuke.Entities.Users.UserInfo
                userName2 = CType(b, DotNetNuke.Entities.Users.UserInfo)
                name2 = userName2.DisplayName
            End Try

            'Return the comparison
            Return name1.CompareTo(name2)
        End Function

    End Class
End Class
