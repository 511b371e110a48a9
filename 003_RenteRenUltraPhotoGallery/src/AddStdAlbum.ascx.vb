Imports DotNetNuke.UI.Utilities
Imports DotNetNuke.Security
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports RenteRen.UltraPhotoGallery.Presentation

''' <summary>
''' Page for creating a new album. Page_Load fills defaults on the first request, btnSave_Click
''' turns the form into an AlbumInfo and stores it, and RaiseClientAPICallbackEvent serves the
''' user-name autocomplete used to pick an album owner.
''' </summary>
Public MustInherit Class AddStdAlbum
    Inherits UPGControlBase
    Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler


#Region "User Comparer Class"
    ''' <summary>
    ''' Orders users by name. Each argument is first cast to UserRoleInfo and read by FullName; if
    ''' that cast or read throws, it is treated as a UserInfo and read by DisplayName. An object of
    ''' neither type, or Nothing, throws from the Catch block.
    ''' </summary>
    Public Class UserComparer
        Implements System.Collections.IComparer

        Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim aName As String
            Dim bName As String
            Try
                Dim aUserRole As DotNetNuke.Entities.Users.UserRoleInfo = CType(a, DotNetNuke.Entities.Users.UserRoleInfo)
                aName = aUserRole.FullName
            Catch e As Exception
                Dim aUser As DotNetNuke.Entities.Users.UserInfo = CType(a, DotNetNuke.Entities.Users.UserInfo)
                aName = aUser.DisplayName
            End Try
            Try
                Dim bUserRole As DotNetNuke.Entities.Users.UserRoleInfo = CType(b, DotNetNuke.Entities.Users.UserRoleInfo)
                bName = bUserRole.FullName
            Catch e As Exception
                Dim bUser As DotNetNuke.Entities.Users.UserInfo = CType(b, DotNetNuke.Entities.Users.UserInfo)
                bName = bUser.DisplayName
            End Try
            ' String.CompareTo is culture-sensitive, so the order follows the current culture
            ' rather than raw character codes.
            Return aName.CompareTo(bName)
        End Function
    End Class
#End Region

#Region "Methods"
    ''' <summary>
    ''' Recursively fills lstParentAlbums with albums that may hold sub-albums. The "no parent"
    ''' entry with value -1 is added only at the top (intparentId &lt;= 0), so it comes first. Only
    ''' albums with no photos that are not RSS albums are listed, and only their children are
    ''' visited. The first call passes (0, 0, 0).
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        If intparentId <= 0 Then
            lstParentAlbums.Items.Add(New ListItem("<" & [Localize]("NoParentAlbum") & ">", "-1"))
        End If
        Dim listAlbums As ArrayList = ListAlbum(ModuleId, intparentId, UserId)
        For i As Integer = 0 To listAlbums.Count - 1
            Dim album As AlbumInfo = CType(listAlbums(i), AlbumInfo)
            ' Skips the album being edited and its direct children, so an album cannot be offered
            ' as its own parent. With currentAlbumId 0, only albums whose ItemId or ParentId is 0
            ' are skipped.
            If album.ItemId <> currentAlbumId And album.ParentId <> currentAlbumId Then
                If album.Photos = 0 And Not album.IsRss Then
                    ' Indents by nesting depth, four dashes per level. For example, intLevel 2
                    ' takes 8 dashes, giving "--------Holidays". Substring throws if intLevel * 4
                    ' exceeds the length of the dash literal.
                    Dim strTitle As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                    lstParentAlbums.Items.Add(New ListItem(strTitle + album.Title, album.ItemId.ToString))
                    If album.SubAlbums > 0 Then BindParentAlbums(album.ItemId, currentAlbumId, intLevel + 1)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes an HTML ordered list describing the chosen folder, sizes, approval, owner and roles
    ''' into lblAdvancedOptions. It runs only on the first load, so it reflects the defaults set
    ''' there, not later edits.
    ''' </summary>
    Private Sub SummarizeAdvancedOptions()
        Dim sb As New Text.StringBuilder
        sb.Append("<ol>")
        sb.Append("<li>" + Localize("RootFolder") + ": <span class='UMGKeyword'>" + txtServerFolder.Text + "</span>.</li>")
        If chkAutoResizing.Checked Then
            sb.Append("<li>" + Localize("MaximumImageResolution") + ": <span class='UMGKeyword'>" + txtMaxPhotoWidth.Text + " x " + txtMaxPhotoHeight.Text + "</span>, " + Localize("ResizedDown") + ".</li>")
        Else
            sb.Append("<li>" + Localize("MaximumImageResolution") + Localize("IsUnlimited") + ".</li>")
        End If
        sb.Append("<li>" + Localize("ThumbnailResolution") + ": <span class='UMGKeyword'>" + txtThumbnailWidth.Text + " x " + txtThumbnailHeight.Text + "</span>.</li>")
        ' With fixed thumbnail sizes enabled, thumbnails are forced to the stated size, so the
        ' summary warns that images may be cropped.
        If Settings(UPGSettingKey_Boolean.FixedThumbnailSize) Then sb.Append("<li>" + Localize("MayBeCropped") + ".</li>")
        If chkNeedApproval.Checked Then sb.Append("<li><span class='UMGKeyword'>" + [Localize]("Approval") + "</span> " + [Localize]("Enabled") + ".</li>")

        ' Rows hidden by Page_Load in non-Normal modes are skipped, so there the list only covers
        ' folder, sizes and approval.
        If trOwner.Visible Then
            sb.Append("<li><span class='UMGKeyword'>" + txtUserName.Text + "</span> " + [Localize]("OwnsThisAlbum") + ".</li>")
        End If

        If trViewRoles.Visible Then
            Dim selectedRoles As String = GetRolesForDisplay(RolePicker3.DefaultRoles)
            If selectedRoles <> "" Then sb.Append("<li><span class='UMGKeyword'>" + selectedRoles + "</span> " + [Localize]("HaveViewPermission") + ".</li>")
        End If
        If trAddRoles.Visible Then
            Dim selectedRoles As String = GetRolesForDisplay(RolePicker1.DefaultRoles)
            If selectedRoles <> "" Then sb.Append("<li><span class='UMGKeyword'>" + selectedRoles + "</span> " + [Localize]("HaveAddPermission") + ".</li>")

            Dim appRoles As String = GetRolesForDisplay(RolePicker4.DefaultRoles)
            If appRoles <> "" Then sb.Append("<li><span class='UMGKeyword'>" + appRoles + "</span> " + [Localize]("HaveApprovalPermission") + ".</li>")

            Dim modRoles As String = GetRolesForDisplay(RolePicker2.DefaultRoles)
            If modRoles <> "" Then sb.Append("<li><span class='UMGKeyword'>" + modRoles + "</span> " + [Localize]("HaveFullPermission") + ".</li>")
        End If

        sb.Append("</ol>")
        lblAdvancedOptions.Text = sb.ToString
    End Sub
    ''' <summary>
    ''' Returns True when relativePath, resolved under baseFolder, stays inside it. Both paths go
    ''' through GetFullPath, which resolves ".." segments, and both get a trailing separator so
    ''' "Portals\0" does not match "Portals\01". Example: a base mapping to C:\Site\Portals\0\ with
    ''' relative "..\1\x" resolves to C:\Site\Portals\1\x\ and gives False. Any exception, such as
    ''' illegal characters, also gives False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal relativePath As String) As Boolean
        Try
            Dim basePath As String = IO.Path.GetFullPath(Server.MapPath(baseFolder))
            If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then basePath &= IO.Path.DirectorySeparatorChar
            ' Leading slashes are trimmed so Path.Combine does not treat the part as rooted and
            ' discard basePath. An empty relative path resolves to the base itself and passes.
            Dim targetPath As String = IO.Path.GetFullPath(IO.Path.Combine(basePath, relativePath.TrimStart("\"c, "/"c)))
            If Not targetPath.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then targetPath &= IO.Path.DirectorySeparatorChar
            Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes at most one leading and one trailing comma from a role list. For example,
    ''' ",Editors,Staff," becomes "Editors,Staff". An empty result makes the summary skip that line.
    ''' </summary>
    Private Function GetRolesForDisplay(ByVal roles As String) As String
        If roles.StartsWith(",") Then roles = roles.Substring(1)
        If roles.EndsWith(",") Then roles = roles.Substring(0, roles.Length - 1)
        Return roles
    End Function
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents optInfo As System.Web.UI.WebControls.RadioButtonList

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Sets the header control's ID and module configuration during Init, so it has its module
    ''' context before any Load handling.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
    End Sub

#End Region

    ''' <summary>
    ''' The role pickers get their IDs and module configuration on every request, postbacks
    ''' included. RolePicker4.DefaultRoles is cleared each time and only refilled on the first load
    ''' in Normal mode.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Enable Role Picker list.
            RolePicker1.ID = "ucRolePicker"
            RolePicker1.ModuleConfiguration = ModuleConfiguration
            RolePicker2.ID = "ucRolePicker2"
            RolePicker2.ModuleConfiguration = ModuleConfiguration
            RolePicker3.ID = "ucRolePicker3"
            RolePicker3.ModuleConfiguration = ModuleConfiguration
            RolePicker4.ModuleConfiguration = ModuleConfiguration
            RolePicker4.DefaultRoles = ""
            ' Defaults are set only on the first request; on postback the controls keep what the
            ' user entered.
            If Not Page.IsPostBack Then
                If PreferedPresentation(UserId).ProviderInstance.SupportMultipleAlbums = MultipleAlbumsSupport.Nested Then ' If photo's provider supports nested albums, prepare parent layer for selection of parent albums.
                    BindParentAlbums(0, 0, 0) ' Recursively bind and add parent albums to the parent albums List.
                Else
                    trParentAlbums.Visible = False ' If nested albums is not supported, hide the parent album selection layer.
                End If
                ' In community gallery, return when the album limit is reached.
                If GalleryMode = RunMode.Community Then
                    ' A MaxAlbums of 0 disables the limit. For example, with MaxAlbums 5 and 5
                    ' existing albums, the user is sent back via SimpleReturn. "And" evaluates
                    ' both sides, so ListAlbum is always queried in this mode.
                    If ListAlbum(ModuleId, -1, UserId).Count >= Settings(UPGSettingKey_Int.MaxAlbums) And Settings(UPGSettingKey_Int.MaxAlbums) > 0 Then
                        SimpleReturn()
                    End If
                End If
                ' Set default physical server path.
                txtServerFolder.Text = PortalSettings.HomeDirectory + ServerPath.Replace("\", "/") + "/(Album ID)"

                ' Set image sizes.
                Dim maxSize As System.Drawing.Size = PreferedPresentation(UserId).ProviderInstance.GetMaxPhotoSize(New System.Drawing.Size(GalleryWidth, GalleryHeight), Me)
                ' The provider derives the maximum photo size from the gallery dimensions.
                ' Thumbnail sizes come from the album logo settings.
                txtMaxPhotoWidth.Text = maxSize.Width.ToString()
                txtMaxPhotoHeight.Text = maxSize.Height.ToString()
                txtThumbnailWidth.Text = Settings(UPGSettingKey_Int.AlbumLogoWidth).ToString
                txtThumbnailHeight.Text = Settings(UPGSettingKey_Int.AlbumLogoHeight).ToString
                If Not Settings(UPGSettingKey_Boolean.ViewPermission) Then trViewRoles.Visible = False
                ' Outside Normal mode, users cannot set permissions, owner or approval. Resizing
                ' is forced on and the folder and size fields are locked, so btnSave_Click also
                ' ignores those values there.
                If GalleryMode <> RunMode.Normal Then ' If it is community version, user cannot set advanced options.
                    trAddRoles.Visible = False
                    trViewRoles.Visible = False
                    trManageRoles.Visible = False
                    trApprovalRoles.Visible = False
                    trViewRoles.Visible = False
                    trOwner.Visible = False
                    chkNeedApproval.Visible = False
                    If GalleryMode = RunMode.Community Then
                        ' In Community mode, only users who can edit the module see the
                        ' default-album option.
                        chkDefaultAlbum.Visible = IsEditable
                    End If

                    chkAutoResizing.Checked = True
                    chkAutoResizing.Enabled = False
                    txtMaxPhotoWidth.Enabled = False
                    txtMaxPhotoHeight.Enabled = False
                    txtServerFolder.Enabled = False
                Else ' If it is small business version
                    ' If module-based add-roles are defined, display the add-roles.
                    Dim addRoles As String = GetUMGDefault("AddRoles_" & PortalId.ToString)
                    ' Stored defaults are keyed per portal, for example "AddRoles_0" for portal 0.
                    ' They are applied only when non-empty.
                    If addRoles <> "" Then RolePicker1.DefaultRoles = Trim(addRoles)
                    ' If module-based manage-roles are defined, display the manage-roles.
                    Dim manageRoles As String = GetUMGDefault("ManageRoles_" & PortalId.ToString)
                    If manageRoles <> "" Then RolePicker2.DefaultRoles = Trim(manageRoles)
                    ' If module-based approval-roles are defined, display the approval-roles.
                    Dim appRoles As String = GetUMGDefault("ApprovalRoles_" & PortalId.ToString)
                    If appRoles <> "" Then RolePicker4.DefaultRoles = Trim(appRoles)
                    ' If module-based view roles are defined, display the view-roles.
                    If trViewRoles.Visible Then
                        Dim viewRoles As String = GetUMGDefault("ViewRoles_" & PortalId.ToString)
                        If viewRoles <> "" Then RolePicker3.DefaultRoles = Trim(viewRoles)
                    End If
                End If

                ' Uses the same "username(email)" form that the callback returns before its "%".
                txtUserName.Text = UserInfo.Username & "(" & UserInfo.Email & ")"
                SummarizeAdvancedOptions()
            End If
        Catch ex As Exception
            ' Module failed to load
            ProcessModuleLoadException(Me, ex)
        End Try

        ' Runs on every request, outside the Try, so postbacks keep the autocomplete scripts and
        ' client variables.
        If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
            RegisterScriptLibrary("AutoComplete.js")
            RegisterScriptLibrary("UserNameAutoComplete.js")

            ' Each key press in the owner box calls the client autoComplete function.
            Me.txtUserName.Attributes.Add("onkeyup", "autoComplete(this)")

            ' Register 3 client namspaces used in client callback.
            ClientAPI.RegisterClientReference(Me.Page, ClientAPI.ClientNamespaceReferences.dnn)
            ClientAPI.RegisterClientReference(Me.Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
            ClientAPI.RegisterClientReference(Me.Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)

            ' Register client variables, since they're only needed by client,
            ' they can't be defined in RegisterClientStrings().
            ClientAPI.RegisterClientVariable(Me.Page, "meClientId", "AddStdAlbum " + Me.ClientID, True)
            ClientAPI.RegisterClientVariable(Me.Page, "itemNotFound", [Localize]("NoUsersFound"), True)
        End If
    End Sub
    ''' <summary>
    ''' Builds the new album from the form. The album is added only when the server folder passes
    ''' the path check; otherwise a client error is registered and nothing is saved.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Not Page.IsValid Then Return
        Dim album As New AlbumInfo
        album.ManagedFolder = True
        ' When the parent list is hidden, ParentId is left unset. The "no parent" entry parses
        ' from "-1".
        If trParentAlbums.Visible Then album.ParentId = SafeParse(lstParentAlbums.SelectedValue)
        Dim physicalBase As String = PortalSettings.HomeDirectory

        ' The folder text must start with the portal home directory (case-sensitive), and the rest
        ' must stay inside it. For example, with HomeDirectory "/Portals/0/",
        ' "/Portals/0/Trips/(Album ID)" is stored as ServerPath "Trips\(Album ID)".
        If Not txtServerFolder.Text.StartsWith(physicalBase) OrElse Not IsInsideFolder(physicalBase, txtServerFolder.Text.Substring(physicalBase.Length).Replace("/", "\")) Then
            RegisterClientError([Localize]("InvalidServerPath"))
        Else
            album.ServerPath = txtServerFolder.Text.Substring(physicalBase.Length).Replace("/", "\")
            album.Description = txtDescription.Text
            album.Title = txtTitle.Text
            album.TnWidth = SafeParse(txtThumbnailWidth.Text)
            album.TnHeight = SafeParse(txtThumbnailHeight.Text)
            ' Role lists are stored only in Normal mode, and view roles only when the
            ' ViewPermission setting is on. Other modes force approval off.
            If GalleryMode = RunMode.Normal Then
                album.NeedApproval = chkNeedApproval.Checked
                album.ComposeRoles = RolePicker1.Roles
                album.ModerationRoles = RolePicker2.Roles
                album.ApprovalRoles = RolePicker4.Roles
                If Settings(UPGSettingKey_Boolean.ViewPermission) Then
                    album.ViewRoles = RolePicker3.Roles
                End If
            Else
                album.NeedApproval = False
            End If
            ' The owner comes from the client variable "selectedItem". It is used only when it
            ' parses above 0 in Normal mode; otherwise the current user owns the album.
            Dim selectedUser As Integer = SafeParse(ClientAPI.GetClientVariable(Page, "selectedItem"))
            If selectedUser > 0 AndAlso GalleryMode = RunMode.Normal Then
                album.Owner = selectedUser
            Else
                album.Owner = UserId
            End If
            ' A width and height of 0 are stored when resizing is off; the summary reports this as
            ' unlimited.
            If chkAutoResizing.Checked Then
                album.MaxPhotoWidth = SafeParse(txtMaxPhotoWidth.Text)
                album.MaxPhotoHeight = SafeParse(txtMaxPhotoHeight.Text)
            Else
                album.MaxPhotoHeight = 0
                album.MaxPhotoWidth = 0
            End If

            album.CreatedByUser = UserId
            album.CreatedDate = Date.Now
            album.ModuleId = ModuleId
            album.PortalId = PortalId
            ' Add returns the new id, which the default-album check below needs.
            album.ItemId = AlbumController.Add(FileSystemControllerInstance, album)
            If chkDefaultAlbum.Checked Then
                DefaultAlbum = album.ItemId
            Else
                ' Clears the default-album setting if it already points at this new id while the
                ' box is unchecked.
                If DefaultAlbum = album.ItemId Then DefaultAlbum = -1
            End If
            ' Drops the module's cached permission data so the new album's roles take effect, then
            ' returns to the album list.
            DotNetNuke.UI.Utilities.DataCache.RemoveCache("UPGPermissionCenter_" & ModuleId.ToString)
            Response.Redirect(EditUrl("Albums"))
        End If
    End Sub

    ''' <summary>
    ''' Returns to the album list without saving anything.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(EditUrl("Albums"))
    End Sub

    ''' <summary>
    ''' Returns matching users as "username(email)%userid" entries joined by "|", for example
    ''' "ann(mail)%5|bob(mail)%7". Outside Normal mode it returns an empty string.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        Dim strResult As String = ""
        If GalleryMode <> RunMode.Normal Then Return strResult
        Dim users As ArrayList = AlbumController.SearchUsers(PortalId, eventArgument)

        For i As Integer = 0 To users.Count - 1
            Dim user As DotNetNuke.Entities.Users.UserInfo = CType(users(i), DotNetNuke.Entities.Users.UserInfo)
            If Not strResult = "" Then strResult += "|"
            strResult += user.Username + "(" + user.Email + ")%" + user.UserID.ToString
            ' The check comes after appending, so the loop stops after index 51, which caps the
            ' result at 52 users.
            If i > 50 Then Exit For
        Next
        Return strResult
    End Function

End Class
