Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for creating an album fed by an RSS URL. It offers an optional parent album, view
''' roles, and an owner chosen through a user-name autocomplete callback.
''' </summary>
Public MustInherit Class AddRSSAlbum
    Inherits UPGControlBase
    Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' At the root, a "&lt;NoParentAlbum&gt;" entry with value "-1" goes first. Only albums with no
    ''' photos that are not RSS are listed, and only their children are visited. Albums equal to
    ''' currentAlbumId, or whose parent is currentAlbumId, are skipped.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        If intparentId <= 0 Then lstParentAlbums.Items. _
        Add(New ListItem("<" & Localize("NoParentAlbum") & ">", "-1"))
        Dim AlbumList As ArrayList = ListAlbum(ModuleId, intparentId, UserId)
        For i As Integer = 0 To AlbumList.Count - 1
            Dim Album As AlbumInfo = CType(AlbumList(i), AlbumInfo)
            If Album.ItemId <> currentAlbumId And Album.ParentId <> currentAlbumId Then
                If Album.Photos = 0 And Not Album.IsRss Then
                    ' Same four-dashes-per-level indent as the album dropdown on the URL upload
                    ' page.
                    Dim preText As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                    lstParentAlbums.Items.Add(New ListItem(preText & Album.Title, Album.ItemId.ToString))
                    If Album.SubAlbums > 0 Then BindParentAlbums(Album.ItemId, currentAlbumId, intLevel + 1)
                End If
            End If
        Next
    End Sub

    'Required by the Web Form Designer
    <Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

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
        Try
            ' Set on every request, so the role picker is configured before btnSave_Click reads
            ' its Roles.
            RolePicker3.ID = "ucRolePicker3"
            RolePicker3.ModuleConfiguration = ModuleConfiguration
            If Not Page.IsPostBack Then
                ' The parent row appears only when the preferred presentation supports nested
                ' albums. When the row is hidden, btnSave_Click leaves ParentId unset.
                If PreferedPresentation(UserId).ProviderInstance.SupportMultipleAlbums = MultipleAlbumsSupport.Nested Then
                    BindParentAlbums(0, 0, 0)
                Else
                    trParentAlbums.Visible = False
                End If

                If GalleryMode = RunMode.Community Then
                    ' Counts albums listed under parent -1. A MaxAlbums of 0 means no limit. With
                    ' a limit of 5 and 5 albums, the user is sent back.
                    Dim AlbumCount As Integer = ListAlbum(ModuleId, -1, UserId).Count
                    Dim MaxComAlbums As Integer = Item(UPGSettingKey_Int.MaxAlbums)
                    If AlbumCount >= MaxComAlbums And MaxComAlbums > 0 Then SimpleReturn()
                End If

                ' View roles apply only in Normal mode. In Community mode, the default-album
                ' checkbox is shown only to editors.
                If GalleryMode <> RunMode.Normal Then
                    trViewRoles.Visible = False

                    If GalleryMode = RunMode.Community Then

                        chkDefaultAlbum.Visible = IsEditable
                    End If

                End If

                ' Uses the same "name(email)" format as the callback entries.
                txtUserName.Text = UserInfo.Username & "(" & UserInfo.Email & ")"

                If Not Item(UPGSettingKey_Boolean.ViewPermission) Then trViewRoles.Visible = False

            End If
        Catch exc As Exception
            DotNetNuke.Services.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

        ' Runs on every request, outside the Try. meClientId carries "AddRSSAlbum " followed by
        ' the ClientID.
        If DotNetNuke.UI.Utilities.ClientAPI.BrowserSupportsFunctionality(DotNetNuke.UI.Utilities.ClientAPI.ClientFunctionality.DHTML) Then
            RegisterScriptLibrary("AutoComplete.js")
            RegisterScriptLibrary("UserNameAutoComplete.js")

            txtUserName.Attributes.Add("onkeyup", "autoComplete(this)")
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn_xml)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientReference(Page, DotNetNuke.UI.Utilities.ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientVariable(Page, "meClientId", "AddRSSAlbum " & ClientID, True)
            DotNetNuke.UI.Utilities.ClientAPI.RegisterClientVariable(Page, "itemNotFound", Localize("NoUsersFound"), True)
        End If


    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Not Page.IsValid Then Return
        Dim strRssUrl As String = txtRssUrl.Text
        If Not AlbumController.ValidateRss(strRssUrl) Then
            'Invalid Rss Feed
            RegisterClientError(Localize("InvalidRssFeed"))
        Else
            Dim Album As New AlbumInfo
            ' The "-1" no-parent entry yields ParentId -1.
            If trParentAlbums.Visible Then Album.ParentId = Utility.SafeParse(lstParentAlbums.SelectedValue)
            If GalleryMode = RunMode.Normal Then
                If Item(UPGSettingKey_Boolean.ViewPermission) Then Album.ViewRoles = RolePicker3.Roles
            End If
            Album.RssUrl = strRssUrl
            ' The client variable holds the chosen user's id. Zero or less makes the current user
            ' the owner.
            Dim selectedItem As Integer = Utility.SafeParse(DotNetNuke.UI.Utilities.ClientAPI.GetClientVariable(Page, "selectedItem"))
            If selectedItem > 0 Then
                Album.Owner = selectedItem
            Else
                Album.Owner = UserId
            End If
            Album.CreatedByUser = UserId
            Album.CreatedDate = Date.Now
            Album.ModuleId = ModuleId
            Album.PortalId = PortalId
            Album.ItemId = AlbumController.Add(FileSystemControllerInstance, Album)

            ' If the box is unchecked and the module default already equals the new id, the
            ' default is cleared to -1.
            If chkDefaultAlbum.Checked Then
                DefaultAlbum = Album.ItemId
            ElseIf DefaultAlbum = Album.ItemId Then
                DefaultAlbum = -1
            End If

            ' Drops the cached permission data for this module so it is rebuilt with the new
            ' album.
            DotNetNuke.UI.Utilities.DataCache.RemoveCache("UPGPermissionCenter_" & ModuleId.ToString)
            ' Reloads the stored album and fetches its feed before leaving the page.
            AlbumController.RefreshRss(FileSystemControllerInstance, AlbumController.Get(Album.ItemId))
            Response.Redirect(EditUrl("Albums"))
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(EditUrl("Albums"))
    End Sub

    ''' <summary>
    ''' Orders by FullName for UserRoleInfo or DisplayName for UserInfo. The type is chosen by
    ''' trying the role cast and falling back on its exception. An object of neither type throws out
    ''' of Compare.
    ''' </summary>
    Public class UserComparer
        Implements IComparer

        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim ctlA, ctlB As String
            Try
                Dim rola As DotNetNuke.Entities.Users.UserRoleInfo = CType(a, DotNetNuke.Entities.Users.UserRoleInfo)
                ctlA = rola.FullName
            Catch ex As Exception
                Dim ua As DotNetNuke.Entities.Users.UserInfo = CType(a, DotNetNuke.Entities.Users.UserInfo)
                ctlA = ua.DisplayName
            End Try
            Try
                Dim rolb As DotNetNuke.Entities.Users.UserRoleInfo = CType(b, DotNetNuke.Entities.Users.UserRoleInfo)
                ctlB = rolb.FullName
            Catch ex As Exception
                Dim ub As DotNetNuke.Entities.Users.UserInfo = CType(b, DotNetNuke.Entities.Users.UserInfo)
                ctlB = ub.DisplayName
            End Try
            Return ctlA.CompareTo(ctlB)
        End Function

    End Class

    ''' <summary>
    ''' Searches portal users by the typed text and returns entries "username(email)%id" joined by
    ''' "|", or "" when nothing matches. The exit test runs after appending and only when i exceeds
    ''' 50, so at most 52 entries are returned.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        Dim Users As ArrayList = AlbumController.SearchUsers(PortalId, eventArgument)

        Dim strResult As String = ""
        For i As Integer = 0 To Users.Count - 1
            Dim user As DotNetNuke.Entities.Users.UserInfo = CType(Users(i), DotNetNuke.Entities.Users.UserInfo)
            If strResult <> "" Then strResult &= "|"
            strResult &= user.Username & "(" & user.Email & ")" & "%" & user.UserID.ToString
            If i > 50 Then Exit For
        Next

        Return strResult
    End Function


End Class
