#Region " Namespaces "
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.UI.Utilities

#End Region


#Region " Class EditAlbum "

''' <summary>
''' Edit form for an album whose pictures come from an RSS feed. On the first non-postback load,
''' Page_Load reads the album from AlbumController and fills the labels, the parent-album list, the
''' music panels and the logo. Save checks the feed URL, writes the edited fields, refreshes the
''' feed and redirects to the album list. Every handler reloads the album by AlbumId instead of
''' keeping it in view state. The owner box uses client-side autocomplete: the script calls
''' RaiseClientAPICallbackEvent for matches and stores the chosen user ID in the client variable
''' "selectedItem", which btnSave_Click reads.
''' </summary>
Public MustInherit Class EditRssAlbum
    Inherits UPGControlBase
    Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler

#Region " Web Form Designer Generated Code "

    Protected ctlHeader As Header
    Protected lblMedias As System.Web.UI.WebControls.Label
    Protected lblLastModifiedDate As System.Web.UI.WebControls.Label
    Protected lblCreatedDate As System.Web.UI.WebControls.Label
    Protected lblAuthor As System.Web.UI.WebControls.Label
    Protected lblTitle As System.Web.UI.WebControls.Label
    Protected lblAlbumId As System.Web.UI.WebControls.Label
    Protected pnlBackgroundMusic As System.Web.UI.WebControls.Panel
    Protected RolePicker3 As ucRolePicker
    Protected txtDescription As System.Web.UI.WebControls.TextBox
    Protected lblLastRefresh As System.Web.UI.WebControls.Label
    Protected lnkBgSound As System.Web.UI.WebControls.HyperLink
    Protected fileMusic As System.Web.UI.HtmlControls.HtmlInputFile
    Protected imgLogo As System.Web.UI.WebControls.Image
    Protected txtAudioCaption As System.Web.UI.WebControls.TextBox
    Protected chkAutoResizing As System.Web.UI.WebControls.CheckBox
    Protected chkDefaultAlbum As System.Web.UI.WebControls.CheckBox
    Protected pnlCurrentMp3 As System.Web.UI.WebControls.Panel
    Protected pnlUploadMp3 As System.Web.UI.WebControls.Panel
    Protected txtUserName As System.Web.UI.WebControls.TextBox
    Protected trParentAlbums As System.Web.UI.HtmlControls.HtmlTableRow
    Protected txtRssUrl As System.Web.UI.WebControls.TextBox
    Protected trViewRoles As System.Web.UI.HtmlControls.HtmlTableRow
    Protected trRefresh As System.Web.UI.HtmlControls.HtmlTableRow
    Protected lnkSeeMedias As System.Web.UI.WebControls.HyperLink
    Protected WithEvents btnUploadMusic As System.Web.UI.WebControls.Button
    Protected WithEvents cmdRemoveMusic As System.Web.UI.WebControls.Button
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lstParentAlbums As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdRefreshNow As System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Fills lstParentAlbums depth-first, so each album is followed directly by its own eligible
    ''' sub-albums. Only albums with no photos that are not RSS-backed are listed, and recursion
    ''' goes only into listed albums. An album equal to currentAlbumId, or directly under it, is
    ''' skipped, so that subtree is never visited.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)

        ' Only the outermost call, which starts from parent 0, adds the "no parent" entry with
        ' value -1; recursive calls pass a real ItemId.
        If intparentId <= 0 Then
            lstParentAlbums.Items.Add(New ListItem("<" & Localize("NoParentAlbum") & ">", "-1"))
        End If

        Dim objAlbums As ArrayList = ListAlbum(ModuleId, intparentId, UserId)

        Dim i As Integer
        For i = 0 To objAlbums.Count - 1
            Dim objAlbumInfo As AlbumInfo = CType(objAlbums(i), AlbumInfo)
            If objAlbumInfo.ItemId <> currentAlbumId And objAlbumInfo.ParentId <> currentAlbumId Then
                If objAlbumInfo.Photos = 0 And objAlbumInfo.IsRss = False Then
                    ' The prefix is four dashes per nesting level, so an album two levels down is
                    ' shown as "--------" followed by its title.
                    Dim strTitle As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                    lstParentAlbums.Items.Add(New ListItem(strTitle & objAlbumInfo.Title, objAlbumInfo.ItemId.ToString))
                    If objAlbumInfo.SubAlbums > 0 Then
                        BindParentAlbums(objAlbumInfo.ItemId, currentAlbumId, intLevel + 1)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The logo has three possible sources: an empty Logo gives the module's default thumbnail, an
    ''' absolute URL is used as is, and anything else is a file name in the album's "tn" folder
    ''' under the portal home directory.
    ''' </summary>
    Private Sub BindLogo(ByVal objAlbumInfo As AlbumInfo)
        If objAlbumInfo.Logo = "" Then
            imgLogo.ImageUrl = Me.ResolveUrl("images/tn.png")
        Else
            If Utility.IsURL(objAlbumInfo.Logo) = True Then
                imgLogo.ImageUrl = objAlbumInfo.Logo
            Else
                imgLogo.ImageUrl = PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/tn/" & objAlbumInfo.Logo
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows either the current-track panel or the upload panel, never both. When an AWS audio key
    ''' is present, Audio is already a full URL and is linked directly. When only a local file
    ''' exists, the link is built under the album's "mp3" folder. When neither exists, the upload
    ''' panel is shown.
    ''' </summary>
    Private Sub BindMp3(ByVal objAlbumInfo As AlbumInfo)
        If objAlbumInfo.AWS_AudioKey <> "" Then
            pnlCurrentMp3.Visible = True
            pnlUploadMp3.Visible = False
            txtAudioCaption.Text = objAlbumInfo.AudioCaption
            lnkBgSound.Text = System.IO.Path.GetFileName(objAlbumInfo.Audio)
            lnkBgSound.NavigateUrl = objAlbumInfo.Audio
        Else
            If objAlbumInfo.Audio <> "" Then
                pnlCurrentMp3.Visible = True
                pnlUploadMp3.Visible = False
                txtAudioCaption.Text = objAlbumInfo.AudioCaption
                lnkBgSound.Text = System.IO.Path.GetFileName(objAlbumInfo.Audio)
                lnkBgSound.NavigateUrl = PortalSettings.HomeDirectory & objAlbumInfo.ServerPath & "/mp3/" & objAlbumInfo.Audio
            Else
                pnlCurrentMp3.Visible = False
                pnlUploadMp3.Visible = True
            End If
        End If
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents optInfo As System.Web.UI.WebControls.RadioButtonList

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' The header gets a fixed ID and the module configuration during Init, before Load runs.
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
    End Sub

#Region " Event Handlers "
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' These two lines run on postbacks too, outside the IsPostBack check, so the role
            ' picker is set up on every request.
            Me.RolePicker3.ID = "ucRolePicker3"
            Me.RolePicker3.ModuleConfiguration = Me.ModuleConfiguration
            If Not Page.IsPostBack Then
                ' If AlbumId is not positive or the album does not exist, the form is left unbound
                ' and the handlers below still run.
                If (AlbumId <= 0) Then
                    Exit Sub
                End If
                Dim objAlbumInfo As AlbumInfo = AlbumController.Get(AlbumId)
                If (objAlbumInfo Is Nothing) Then
                    'Albumid is received as param, but album not exist.
                    Exit Sub
                End If
                ' The parent list appears only when the user's preferred presentation supports
                ' nested albums; otherwise its whole table row is hidden.
                If Me.PreferedPresentation(UserId).ProviderInstance.SupportMultipleAlbums = MultipleAlbumsSupport.Nested Then
                    BindParentAlbums(0, 0, 0)
                    MakeSelection(lstParentAlbums, objAlbumInfo.ParentId.ToString)
                Else
                    trParentAlbums.Visible = False
                End If

                If Me.PreferedPresentation(UserId).ProviderInstance.SupportBackgroundMusic = True Then
                    pnlBackgroundMusic.Visible = True
                Else
                    pnlBackgroundMusic.Visible = False
                End If

                lnkSeeMedias.NavigateUrl = EditUrl("AlbumId", objAlbumInfo.ItemId.ToString, "Manage")

                ' The literal #12:00:00 AM# equals DateTime's default value, so an album that was
                ' never modified shows "N/A".
                If objAlbumInfo.LastModifiedDate <> #12:00:00 AM# Then
                    lblLastModifiedDate.Text = objAlbumInfo.LastModifiedDate.ToString
                Else
                    lblLastModifiedDate.Text = "N/A"
                End If
                lblCreatedDate.Text = objAlbumInfo.CreatedDate.ToString
                ' When the creator and the owner differ, both names are shown as "creator /
                ' owner".
                If objAlbumInfo.CreatedByUser <> objAlbumInfo.Owner Then
                    lblAuthor.Text = Utility.GetUserName(objAlbumInfo.CreatedByUser, PortalId) & " / " & Utility.GetUserName(objAlbumInfo.Owner, PortalId)
                Else
                    lblAuthor.Text = Utility.GetUserName(objAlbumInfo.CreatedByUser, PortalId)
                End If
                ' Photos take priority over sub-albums, so 5 photos gives "5" followed by the
                ' localized "items" text, whatever the sub-album count.
                If objAlbumInfo.Photos > 0 Then
                    lblMedias.Text = objAlbumInfo.Photos.ToString & Localize("items")
                ElseIf objAlbumInfo.SubAlbums > 0 Then
                    lblMedias.Text = objAlbumInfo.SubAlbums.ToString & Localize("subalbums")
                Else
                    lblMedias.Text = Localize("empty")
                End If
                lblAlbumId.Text = objAlbumInfo.ItemId.ToString
                lblTitle.Text = objAlbumInfo.Title
                txtRssUrl.Text = objAlbumInfo.RssUrl
                txtDescription.Text = objAlbumInfo.Description
                txtAudioCaption.Text = objAlbumInfo.AudioCaption
                BindMp3(objAlbumInfo)
                BindLogo(objAlbumInfo)
                Me.RolePicker3.Roles = objAlbumInfo.ViewRoles

                ' The Then branch is empty on purpose: the delete link stays visible only for
                ' users above PRIVATE_ALBUM permission or for the album's owner.
                If CType(UserPermission, EDIT_MODE) > EDIT_MODE.PRIVATE_ALBUM Or objAlbumInfo.Owner = UserId Then
                Else
                    lnkDelete.Visible = False
                End If
                Dim objUser As DotNetNuke.Entities.Users.UserInfo = DotNetNuke.Entities.Users.UserController.GetUser(PortalId, objAlbumInfo.Owner, True)
                If Not objUser Is Nothing Then
                    ' The owner is shown as "username(email)", the same format the autocomplete
                    ' callback returns.
                    txtUserName.Text = objUser.Username & "(" & objUser.Email & ")"
                End If
                If DefaultAlbum = AlbumId Then
                    chkDefaultAlbum.Checked = True
                End If
                Dim strExtensions As String = ""
                Try
                    ' If the host setting is missing or cannot be cast, the catch leaves the list
                    ' empty, and the upload button is then disabled.
                    strExtensions = CType(Common.Globals.HostSettings("FileExtensions"), String)
                Catch ex As Exception

                End Try
                ' Wrapping the list in commas lets ",mp3," match only a whole entry, so "jpg,mp3"
                ' becomes ",jpg,mp3," and matches, while "mp3x" would not. The match is
                ' case-sensitive.
                strExtensions = "," & strExtensions & ","
                If strExtensions.IndexOf(",mp3,") < 0 Then
                    Me.btnUploadMusic.Enabled = False
                End If

                If Not Me(UPGSettingKey_Boolean.ViewPermission) Then
                    trViewRoles.Visible = False
                End If

                ' When the confirm box returns false, the browser cancels the delete postback.
                lnkDelete.Attributes.Add("onClick", "javascript:return confirm('" & DotNetNuke.Services.Localization.Localization.GetString("DeleteItem") & "');")
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
        ' This runs on every request, postbacks included, because it sits outside the Try block.
        ' It loads the autocomplete scripts and the client variables they read.
        If DotNetNuke.UI.Utilities.ClientAPI.BrowserSupportsFunctionality(DotNetNuke.UI.Utilities.ClientAPI.ClientFunctionality.DHTML) Then
            RegisterScriptLibrary("AutoComplete.js")
            RegisterScriptLibrary("UserNameAutoComplete.js")
            txtUserName.Attributes.Add("onkeyup", "autoComplete(this)")

            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn_xml)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientVariable(Page, "meClientId", "EditRSSAlbum " & Me.ClientID, True)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientVariable(Page, "itemNotFound", Localize("NoUsersFound"), True)
        End If
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: page validation, then the feed check, and only after that the
    ''' album is loaded, changed and saved.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If (Not Page.IsValid) Then
            Exit Sub
        End If
        Dim rssUrl As String = txtRssUrl.Text
        If (Not AlbumController.ValidateRss(rssUrl)) Then
            RegisterClientError(Localize("InvalidRssFeed"))
            Exit Sub
        End If
        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(AlbumId)
        ' Visible is false when the parent table row was hidden, so in that case the album keeps
        ' its current ParentId.
        If lstParentAlbums.Visible Then
            objAlbumInfo.ParentId = Utility.SafeParse(lstParentAlbums.SelectedValue)
        End If
        objAlbumInfo.Description = txtDescription.Text
        objAlbumInfo.AudioCaption = txtAudioCaption.Text
        ' View roles are written back only when the view-permission setting is on, which is also
        ' when the role row is shown.
        If Me(UPGSettingKey_Boolean.ViewPermission) Then
            objAlbumInfo.ViewRoles = Me.RolePicker3.Roles
        End If
        objAlbumInfo.RssUrl = rssUrl
        ' "selectedItem" holds the user ID the autocomplete script stored. An empty or non-numeric
        ' value parses to zero or less, so the current owner is kept.
        Dim NewOwner As Integer = Utility.SafeParse(ClientAPI.GetClientVariable(Page, "selectedItem"))
        If NewOwner > 0 Then
            objAlbumInfo.Owner = NewOwner
        End If
        ' The album is saved first so that RefreshRss reads the new feed URL.
        AlbumController.Update(FileSystemControllerInstance, objAlbumInfo)
        AlbumController.RefreshRss(FileSystemControllerInstance, objAlbumInfo)
        ' Checking the box makes this album the module default. Unchecking it clears the default
        ' to -1, but only if this album was the default.
        If chkDefaultAlbum.Checked Then
            Me.DefaultAlbum = objAlbumInfo.ItemId
        ElseIf DefaultAlbum = objAlbumInfo.ItemId Then
            Me.DefaultAlbum = -1
        End If
        Response.Redirect(EditUrl("Albums"))
    End Sub

    ''' <summary>
    ''' The delete goes through the file-system controller passed in, then the user is sent back to
    ''' the album list.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        AlbumController.Delete(FileSystemControllerInstance, AlbumId)
        Response.Redirect(EditUrl("Albums"))
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(EditUrl("Albums"))
    End Sub

    ''' <summary>
    ''' DetachAudio changes the album object, QuickUpdate saves it, and BindMp3 then shows the
    ''' upload panel again.
    ''' </summary>
    Private Sub cmdRemoveMusic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveMusic.Click
        Dim objAlbumInfo As AlbumInfo = AlbumController.Get(AlbumId)

        FileSystemControllerInstance.DetachAudio(objAlbumInfo)
        AlbumController.QuickUpdate(objAlbumInfo)
        lnkBgSound.Text = ""
        BindMp3(objAlbumInfo)

    End Sub

    ''' <summary>
    ''' A missing or zero-length posted file is ignored with no message.
    ''' </summary>
    Private Sub btnUploadMusic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUploadMusic.Click
        If (Not Me.fileMusic.PostedFile Is Nothing) Then
            If (Me.fileMusic.PostedFile.ContentLength > 0) Then
                Dim objAlbumInfo As AlbumInfo = AlbumController.Get(AlbumId)
                Dim errMessage As String = FileSystemControllerInstance.AttachAudio(objAlbumInfo, Me.fileMusic.PostedFile)
                ' AttachAudio returns an empty string on success; any other text is shown as an
                ' error and nothing is saved.
                If errMessage = "" Then
                    AlbumController.QuickUpdate(objAlbumInfo)
                    BindMp3(objAlbumInfo)
                Else
                    RegisterClientError_Ajax(errMessage)
                End If
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' RefreshRss returns how many new photos it pulled from the feed. That number replaces "[X]"
    ''' in the localized message, so 3 gives "3" plus the text. The modified-date label changes to
    ''' the server's current time only when the count is above zero.
    ''' </summary>
    Private Sub cmdRefreshNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshNow.Click
        Dim photoCount As Integer = AlbumController.RefreshRss(FileSystemControllerInstance, AlbumController.Get(Me.AlbumId))
        RegisterClientError(Localize("[X]NewPhotos").Replace("[X]", photoCount.ToString))
        If photoCount > 0 Then
            Me.lblLastModifiedDate.Text = DateTime.Now.ToString
        End If
    End Sub

    ''' <summary>
    ''' Orders users by name, accepting UserRoleInfo (by FullName) or UserInfo (by DisplayName). The
    ''' type is found by trying the UserRoleInfo cast and falling back to UserInfo when it throws.
    ''' </summary>
    Public Class UserComparer
        Implements IComparer

        Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim userA As String
            Try
                Dim userA2 As DotNetNuke.Entities.Users.UserRoleInfo = CType(a, DotNetNuke.Entities.Users.UserRoleInfo)
                userA = userA2.FullName
            Catch ex As Exception
                Dim userA2 As DotNetNuke.Entities.Users.UserInfo = CType(a, DotNetNuke.Entities.Users.UserInfo)
                userA = userA2.DisplayName
            End Try
            Dim userB As String
            Try
                Dim userB2 As DotNetNuke.Entities.Users.UserRoleInfo = CType(b, DotNetNuke.Entities.Users.UserRoleInfo)
                userB = userB2.FullName
            Catch ex As Exception
                Dim userB2 As DotNetNuke.Entities.Users.UserInfo = CType(b, DotNetNuke.Entities.Users.UserInfo)
                userB = userB2.DisplayName
            End Try

            ' CompareTo uses culture-sensitive comparison of the two names.
            Return userA.CompareTo(userB)
        End Function
    End Class

    ''' <summary>
    ''' Answers the autocomplete callback. The typed text is searched within the portal, and each
    ''' match becomes "username(email)%userId", with entries joined by "|". The script splits out
    ''' the ID after "%" and stores it as "selectedItem". No matches return an empty string.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        Dim userList As ArrayList = AlbumController.SearchUsers(PortalId, eventArgument)
        Dim returnString As String = ""

        Dim i As Integer
        For i = 0 To userList.Count - 1
            Dim objUser As DotNetNuke.Entities.Users.UserInfo = CType(userList.Item(i), DotNetNuke.Entities.Users.UserInfo)
            If returnString <> "" Then
                returnString = returnString & "|"
            End If

            returnString = returnString & objUser.Username & "(" & objUser.Email & ")%" & objUser.UserID.ToString

            ' The check comes after the append, so indexes 0 through 21 are added and the list
            ' holds at most 22 users.
            If i > 20 Then
                Exit For
            End If
        Next
        Return returnString
    End Function

End Class

#End Region
