Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib.Zip
Imports Image = System.Web.UI.WebControls.Image

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Utilities

''' <summary>
''' Lists the albums under a parent chosen from a dropdown and lets the user reorder them by
''' dragging, delete them, and edit their title and description through a client callback. On the
''' first request, Page_Load fills the parent dropdown recursively, optionally preselects the
''' current album, binds the album list for the selected parent and sets the add-album link. A drag
''' arrives as "source/dest" text in the txtApplyDrag textbox; MoveAlbum reassigns the stored sort
''' orders across that range of rows, and BindData then rebinds. BindData and MoveAlbum share the
''' list's row order and its hidden labels (lblSortOrder, lblAlbumId), so the rows must still match
''' the last binding when a move is applied.
''' </summary>
Public MustInherit Class Albums
    Inherits UPGControlBase
    Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler

#Region "Web Form Designer Generated Code"
    Protected ctlHeader As Global.RenteRen.UltraPhotoGallery.Header
    Protected lnkAddNew As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lstAlbumList As System.Web.UI.WebControls.DataList
    Protected pnlParentAlbum As System.Web.UI.WebControls.Panel
    Protected WithEvents cboParentAlbum As DropDownList
    Protected WithEvents txtApplyDrag As TextBox

#Region " bind dropdown "
    ''' <summary>
    ''' Starts the recursion at the gallery root (parent 0) at indent level 1. If only the root
    ''' entry was added, no album has subalbums, so there is no other parent to choose and the panel
    ''' is hidden.
    ''' </summary>
    Private Sub BindParents()
        BindParentAlbums(0, 0, 1)

        If cboParentAlbum.Items.Count = 1 Then
            pnlParentAlbum.Visible = False
        End If
    End Sub
    Private htAlbumFlags As New Hashtable
    ''' <summary>
    '''     Find out if subalbums has Album 
    ''' </summary>
    ''' <param name="intparentId">
    '''         the parent ID 
    ''' </param>
    ''' <param name="currentAlbumId"></param>
    ''' <remarks>
    '''         check if subalbums has album "currentAlbumId" 
    ''' </remarks>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        ' Only albums with SubAlbums greater than zero are listed and recursed into, so the
        ' dropdown shows only albums that contain other albums. Albums whose id or parent equals
        ' currentAlbumId are skipped together with their whole subtree.
        Dim arr As ArrayList = ListAlbum(ModuleId, intparentId, UserId) ' include private pictures

        ' The root entry is added once, at the top level only, showing the number of root albums
        ' and using the value "0".
        If intparentId = 0 Then
            cboParentAlbum.Items.Add(New ListItem(Localize("GalleryRoot") & " (" & arr.Count.ToString & ")", "0"))
        End If

        Dim i As Integer
        For i = 0 To arr.Count - 1
            Dim album As AlbumInfo = arr(i)

            If album.ItemId <> currentAlbumId And album.ParentId <> currentAlbumId Then
                If album.SubAlbums > 0 Then
                    ' Adds four dashes per level: level 1 gives "----" and level 2 gives
                    ' "--------". Substring throws once intLevel * 4 exceeds the length of the
                    ' dash string.
                    Dim indenting As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                    cboParentAlbum.Items.Add(New ListItem(indenting & album.Title & " (" & album.SubAlbums.ToString & ")", album.ItemId.ToString))
                    BindParentAlbums(album.ItemId, currentAlbumId, intLevel + 1)
                End If
            End If
        Next i
    End Sub
#End Region
    Private Sub BindData()
        ' The dropdown value is the parent album id, and the root entry's value is "0".
        Dim intParentAlbum As Integer = Utility.SafeParse(cboParentAlbum.SelectedValue)
        Dim arr As ArrayList
        arr = ListAlbum(ModuleId, intParentAlbum, UserId) ' include private pictures

        lstAlbumList.DataSource = arr
        lstAlbumList.DataBind()

        Dim i As Integer
        For i = 0 To lstAlbumList.Items.Count - 1
            Dim imgDelete As ImageButton = CType(lstAlbumList.Items(i).FindControl("imgDelete"), ImageButton)
            ' If the user cancels the confirm dialog, it returns false and the delete postback is
            ' stopped.
            imgDelete.Attributes.Add("onClick", "javascript:return confirm('" & Localization.GetString("DeleteItem") & "');")

            Dim imgLogo As Image = CType(lstAlbumList.Items(i).FindControl("imgLogo"), Image)
            ' Row i of the DataList was bound from arr(i), so both indexes refer to the same
            ' album.
            Dim objAlbum As AlbumInfo = arr(i)

            ' An empty logo shows the placeholder. A relative logo points to the "tn" thumbnail
            ' folder under the portal home directory and the album's server path. A full URL is
            ' used as it is.
            If objAlbum.Logo = "" Then
                imgLogo.ImageUrl = ResolveUrl("images/tn.png")
            Else
                If Not Utility.IsURL(objAlbum.Logo) Then
                    ' put the server path
                    imgLogo.ImageUrl = PortalSettings.HomeDirectory & objAlbum.ServerPath_Left & "/tn/" & objAlbum.Logo ' small thumbnail  
                Else
                    imgLogo.ImageUrl = objAlbum.Logo ' full URL
                End If

                ' The width is capped at 200 pixels only when the configured logo width is larger
                ' than that; otherwise it is left unchanged here.
                If Me(UPGSettingKey_Int.AlbumLogoWidth) > 200 Then
                    ' limit the maximum to 200 pixels
                    imgLogo.Width = Unit.Pixel(200)
                End If
            End If

            Dim lblSub As Label = CType(lstAlbumList.Items(i).FindControl("lblSub"), Label)
            ' Shows the subalbum count when the album has subalbums; otherwise it shows the photo
            ' count.
            If objAlbum.SubAlbums > 0 Then
                lblSub.Text = objAlbum.SubAlbums.ToString & " " & Localize("albums")
            Else
                lblSub.Text = objAlbum.Photos.ToString & " " & Localize("photos")
            End If
        Next
    End Sub

    Private Sub MoveAlbum(ByVal sourceIndex As Integer, ByVal destIndex As Integer)
        ' Indexes beyond the last row leave everything unchanged. Negative indexes are filtered
        ' out earlier by cmdApplyDrag_Click.
        If Math.Max(sourceIndex, destIndex) > lstAlbumList.Items.Count - 1 Then
            ' Presumably this should not happen
            Exit Sub
        End If

        ' Collects the sort orders of rows min..max in ascending row order. These values are then
        ' handed back out so that the set of sort orders never changes; only which album holds
        ' each one changes.
        Dim sortQueue As New Queue
        Dim i As Integer
        For i = Math.Min(sourceIndex, destIndex) To Math.Max(sourceIndex, destIndex)
            Dim itm As DataListItem = lstAlbumList.Items(i)
            Dim lblSortOrder As Label = CType(itm.FindControl("lblSortOrder"), Label)

            Dim intSortOrder As Integer = Utility.SafeParse(lblSortOrder.Text)
            sortQueue.Enqueue(intSortOrder)
        Next i

        ' Rush or delay item (sourceIndex)
        If sourceIndex > destIndex Then
            ' Moving up: with sort orders 10, 20, 30, 40 in rows 0 to 3, a move from 3 to 1 queues
            ' 20, 30, 40. Row 3's album gets 20, row 1 gets 30 and row 2 gets 40. Each album is
            ' reloaded by the id held in its hidden label before it is saved.
            Dim objAlbum As AlbumInfo = AlbumController.Get(Utility.SafeParse(CType(lstAlbumList.Items(sourceIndex).FindControl("lblAlbumId"), Label).Text))
            ' Item at new position
            objAlbum.SortOrder = CType(sortQueue.Dequeue, Integer)
            AlbumController.QuickUpdate(objAlbum)

            For i = destIndex To sourceIndex - 1
                Dim lblAlbumId As Label = CType(lstAlbumList.Items(i).FindControl("lblAlbumId"), Label)
                Dim intAlbumId As Integer = Utility.SafeParse(lblAlbumId.Text)
                Dim objAlbum2 As AlbumInfo = AlbumController.Get(intAlbumId)
                ' Item at new position
                objAlbum2.SortOrder = CType(sortQueue.Dequeue, Integer)
                AlbumController.QuickUpdate(objAlbum2)
            Next i
        Else
            ' Moving down: a move from 1 to 3 queues 20, 30, 40. Row 2 gets 20, row 3 gets 30, and
            ' the moved album in row 1 takes the last value, 40.
            For i = sourceIndex + 1 To destIndex
                Dim lblAlbumId As Label = CType(lstAlbumList.Items(i).FindControl("lblAlbumId"), Label)
                Dim intAlbumId As Integer = Utility.SafeParse(lblAlbumId.Text)
                Dim objAlbum As AlbumInfo = AlbumController.Get(intAlbumId)
                ' Item at new position
                objAlbum.SortOrder = CType(sortQueue.Dequeue, Integer)
                AlbumController.QuickUpdate(objAlbum)
            Next i
            Dim objAlbum2 As AlbumInfo = AlbumController.Get(Utility.SafeParse(CType(lstAlbumList.Items(sourceIndex).FindControl("lblAlbumId"), Label).Text))
            ' Item at new position
            objAlbum2.SortOrder = CType(sortQueue.Dequeue, Integer)
            AlbumController.QuickUpdate(objAlbum2)
        End If

        ' Called after all sort orders are saved, so the change is reported once per move.
        FileSystemControllerInstance.NofityChange()
    End Sub
    Private Sub ShowHideAddLink()
        lnkAddNew.NavigateUrl = EditUrl("AddStdAlbum")
        ' Counts albums using parent -1. In single-album presentations, the add link becomes an
        ' alert as soon as any album exists.
        Dim intAlbumCount As Integer = ListAlbum(ModuleId, -1, UserId).Count ' include private pictures
        ' only apply to the current user
        If PreferedPresentation(UserId).ProviderInstance.SupportMultipleAlbums = MultipleAlbumsSupport.Single Then
            If intAlbumCount > 0 Then
                lnkAddNew.NavigateUrl = "javascript:alert('" & Me.Localize("SingleAlbumOnly") & "');"
                Exit Sub
            End If
        End If

        If GalleryMode = RunMode.Community Then
            Dim intMaxAlbums As Integer = Me(UPGSettingKey_Int.MaxAlbums)
            ' cannot more than the limit
            If intAlbumCount >= intMaxAlbums And intMaxAlbums > 0 Then
                lnkAddNew.NavigateUrl = "javascript:alert('" & Me.Localize("NoMoreAlbums") & "');"
            End If
        End If
    End Sub

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
#End Region

    Protected WithEvents optInfo As System.Web.UI.WebControls.RadioButtonList

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' The header's ID and module configuration are set during Init, before it loads.
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = ModuleConfiguration
    End Sub
    ''' <summary>
    ''' Runs when the hidden textbox's text changes, for example to "3/1". IndexOf &gt; 0 requires
    ''' the slash to come after at least one character. Clearing the text afterwards keeps the move
    ''' from being applied again on the next postback.
    ''' </summary>
    Private Sub cmdApplyDrag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtApplyDrag.TextChanged
        Dim value As String = txtApplyDrag.Text

        ' dragged
        If value.IndexOf("/") > 0 Then
            Dim intSourceIndex As Integer = Utility.SafeParse(value.Split("/"c)(0))
            Dim intDestIndex As Integer = Utility.SafeParse(value.Split("/"c)(1))

            If intSourceIndex >= 0 And intDestIndex >= 0 Then
                MoveAlbum(intSourceIndex, intDestIndex)
                BindData()
            End If

            ' clear value
            txtApplyDrag.Text = ""
        End If
    End Sub

    Protected Sub imgDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' The button's tooltip carries the album id. Integer.Parse throws if the tooltip is not
        ' numeric.
        Dim intAlbumID As Integer = Integer.Parse(CType(sender, ImageButton).ToolTip)
        ' Users with more than Read permission, or the album's owner, may delete. Anyone else
        ' returns silently with nothing changed.
        If Not (Me.UserPermission > PermissionCode.Read Or AlbumController.Get(intAlbumID).Owner = Me.UserId) Then Return
        AlbumController.Delete(FileSystemControllerInstance, intAlbumID)

        BindData()
        ' Deleting lowers the album count, so the add link's limit checks are evaluated again.
        ShowHideAddLink()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Binding happens only on the first request. On postbacks the list and dropdown are
            ' restored from view state, which is what MoveAlbum reads.
            If Not Page.IsPostBack Then
                lnkAddNew.NavigateUrl = EditUrl("AddStdAlbum")

                BindParents()
                If Me.AlbumId > 0 Then
                    ' The current album is preselected before BindData so that the list shows its
                    ' children.
                    GlbControlBase.MakeSelection(cboParentAlbum, Me.AlbumId.ToString)
                End If
                BindData()
                ShowHideAddLink()
            End If

            ' AJAX
            If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
                ' Registers the dnn client scripts that the XMLHTTP callback to
                ' RaiseClientAPICallbackEvent needs.
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn)
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    Private Sub cboParentAlbum_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboParentAlbum.SelectedIndexChanged
        BindData()
    End Sub

#Region " AJAX "
    Public Function GetAlbumOwner(ByVal intUserId As Integer) As String
        Try
            Dim objUserCtrl As Users.UserController = New Users.UserController()
            ' Returns the user's display name, or an empty string if the lookup throws for any
            ' reason.
            Return objUserCtrl.GetUser(PortalId, intUserId).DisplayName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The argument has the form "save|id|title|description". Any other command does nothing and
    ''' returns an empty string.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        ' Split up the arguments into the command fragment and arguments fragment
        Dim args() As String = eventArgument.Split(New Char() {"|"c})
        Dim command As String = args(0)
        Select Case command
            Case "save"
                Dim intId As Integer = Utility.SafeParse(args(1))
                Dim objAlbum As AlbumInfo = AlbumController.Get(intId)
                ' Saves only when the album belongs to this module and the user has Manage
                ' permission on the module or on this album. Otherwise it returns an empty string
                ' with no change.
                If objAlbum.ModuleId <> ModuleId OrElse Not (UserPermission >= UPGPermission.Manage OrElse AlbumController.HasPermission(objAlbum, UserInfo, PermissionType.Manage)) Then Return ""
                objAlbum.Title = args(2)
                objAlbum.Description = args(3)
                AlbumController.Update(FileSystemControllerInstance, objAlbum)
        End Select

        Return ""
    End Function
#End Region
End Class
