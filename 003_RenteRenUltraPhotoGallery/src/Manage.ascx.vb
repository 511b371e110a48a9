Imports Utility = RenteRen.UltraPhotoGallery.Utility
Imports DotNetNuke
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.UI.Utilities

Partial Public MustInherit Class Manage
    Inherits UPGControlBase
    Implements IClientAPICallbackEventHandler

#Region " Private Members "

    ''' <summary>
    ''' Returns True when the configured order differs from descending by creation date: either the
    ''' sort order starts with "asc" (any case) or the first sorting field is anything other than
    ''' createddate. Only a descending order on createddate gives False.
    ''' </summary>
    Private ReadOnly Property NeedReSort() As Boolean
        Get
            If Me(UPGSettingKey_String.SortOrder).ToLower.StartsWith("asc") Then Return True
            If Not Me(UPGSettingKey_String.FirstSortingField).ToLower = "createddate" Then Return True
            Return False
        End Get
    End Property

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns an empty string when NeedReSort is False, so no dragConfirm function is defined.
    ''' Otherwise the script asks through window.confirm with the localized DragConfirm text until
    ''' the user accepts. After that, later calls return true without asking, but the call in which
    ''' the user accepts still returns false.
    ''' </summary>
    Public ReadOnly Property SortConfirmation() As String
        Get
            If Not NeedReSort Then Return ""

            Dim sb As New System.Text.StringBuilder
            sb.Append("var dragConfirmed = false;" & vbCrLf)
            sb.Append("function dragConfirm()" & vbCrLf)
            sb.Append("{" & vbCrLf)
            sb.Append("if (dragConfirmed)" & vbCrLf)
            sb.Append("return true;" & vbCrLf)
            sb.Append("if (window.confirm('" & Localize("DragConfirm") & "')) " & vbCrLf)
            sb.Append("dragConfirmed = true;" & vbCrLf)
            sb.Append("else" & vbCrLf)
            sb.Append("dragConfirmed=false;" & vbCrLf)
            sb.Append("return false;" & vbCrLf)
            sb.Append("}")
            Return sb.ToString
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Fills the album drop-down from the root (parent 0, depth 0). It also adds a client onchange
    ''' handler that returns false whenever isclickable(this) is false.
    ''' </summary>
    Private Sub BindParents()
        BindParentAlbums(0, 0, 0)
        cboParentAlbum.Attributes.Add("onchange", "if (!isclickable(this))return false;")
    End Sub

    ''' <summary>
    ''' Walks the albums under intparentId depth-first, so each listed album is followed at once by
    ''' its descendants and the drop-down reads as an indented tree.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)

        Dim aryPhotoAlbums As ArrayList = ListAlbum(ModuleId, intparentId, UserId)
        For i As Integer = 0 To aryPhotoAlbums.Count - 1

            Dim objInfo As AlbumInfo = CType(aryPhotoAlbums(i), AlbumInfo)
            ' Non-RSS albums are always candidates, and RSS albums only when they hold at least
            ' one photo.
            If objInfo.Photos > 0 Or Not objInfo.IsRss Then

                ' Indentation is four dashes per level, so level 2 takes Substring(0, 8) and gives
                ' "--------".
                Dim strSpace As String = "--------------------------------------------------------------------------------------------"
                strSpace = strSpace.Substring(0, intLevel * 4)
                Dim strSubalbums As String
                ' Albums that contain sub-albums show no count, while leaf albums show their photo
                ' count, e.g. "Trips (12)".
                If objInfo.SubAlbums > 0 Then
                    strSubalbums = ""
                Else
                    strSubalbums = " (" & objInfo.Photos.ToString & ")"
                End If

                ' Users at permission level 4 or above see every album, and others only albums
                ' where they hold Manage permission. Continue For also skips the recursion below,
                ' so children of an album the user cannot manage are never listed.
                If Not UserPermission >= 4 Then
                    If Not AlbumController.HasPermission(objInfo, UserInfo, PermissionType.Manage) Then
                        Continue For
                    End If
                End If

                cboParentAlbum.Items.Add(New ListItem(strSpace & objInfo.Title & strSubalbums, objInfo.ItemId.ToString))

            End If

            ' This sits outside the RSS filter above, so an RSS album with no photos is left out,
            ' yet its sub-albums are still listed one level deeper.
            If objInfo.SubAlbums > 0 Then
                BindParentAlbums(objInfo.ItemId, currentAlbumId, intLevel + 1)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Binds one page of approved photos for the selected album and media type. When resetPages is
    ''' True, the pager's page count is recomputed; the callers do this after album, type or size
    ''' changes, deletes and syncs. False keeps the pager as is, which is used for page changes and
    ''' drag reordering.
    ''' </summary>
    Private Sub BindData(ByVal resetPages As Boolean)
        Dim intAlbumId As Integer = Utility.SafeParse(cboParentAlbum.SelectedValue)

        Dim aryPhotos As ArrayList = PhotoController.List(intAlbumId, PhotoStatus.Approved, Utility.SafeParse(cboMediaType.SelectedValue), False)
        Dim objPds As New PagedDataSource
        objPds.DataSource = aryPhotos
        objPds.AllowPaging = True
        objPds.PageSize = Utility.SafeParse(cboPageSize.SelectedValue)

        ' The pager's current page is used as the index only while it is below the new page count;
        ' otherwise the data source stays on its first page. For example, index 3 with 25 photos
        ' at 10 per page (PageCount 3) shows page 0.
        If ucNumericPagination.CurrentPage < objPds.PageCount Then
            objPds.CurrentPageIndex = ucNumericPagination.CurrentPage
        End If
        If resetPages Then
            ucNumericPagination.Pages = objPds.PageCount
        End If

        lstPhotoList.DataSource = objPds
        lstPhotoList.DataBind()

        ' Each delete button gets a client confirm with the localized DeleteItem text; returning
        ' false from it cancels the postback.
        For i As Integer = 0 To lstPhotoList.Items.Count - 1
            Dim imgDelete As ImageButton = CType(lstPhotoList.Items(i).FindControl("imgDelete"), ImageButton)
            imgDelete.Attributes.Add("onClick", "javascript:return confirm('" + Localization.GetString("DeleteItem") + "');")
        Next

        ' The sync button's alternate text shows the folder being synchronized: the portal home
        ' directory followed by the album's ServerPath_Left.
        If Not imgSync Is Nothing And intAlbumId > 0 Then

            Dim objAlbum As AlbumInfo = AlbumController.Get(intAlbumId)
            imgSync.AlternateText = "Synchronize " & PortalSettings.HomeDirectory & objAlbum.ServerPath_Left

        End If

    End Sub

    ''' <summary>
    ''' Writes album, media type, page size and current page as one pipe-joined cookie value such as
    ''' "12|1|20|0". Page_Load reads back only the first two fields. No expiry is set, so it lasts
    ''' only for the browser session.
    ''' </summary>
    Private Sub SaveCurrentSelection()
        Dim c As HttpCookieCollection = Response.Cookies
        c.Add(New HttpCookie("ManageSelection", cboParentAlbum.SelectedValue & "|" & cboMediaType.SelectedValue & "|" & cboPageSize.SelectedValue & "|" & ucNumericPagination.CurrentPage.ToString))
    End Sub

    ''' <summary>
    ''' Reorders photos by rotating their existing SortOrder values across positions min..max of the
    ''' current page's items. The values are queued in display order and handed out again, with the
    ''' moved photo taking the first slot when moving toward the front and the last slot otherwise.
    ''' The indices are item positions on the current page only.
    ''' </summary>
    Private Sub MovePhoto(ByVal sourceIndex As Integer, ByVal destIndex As Integer)
        Dim aryIndex As New Queue()
        Dim i As Integer
        For i = Math.Min(sourceIndex, destIndex) To Math.Max(sourceIndex, destIndex)

            Dim lblSortOrder As Label = CType(lstPhotoList.Items(i).FindControl("lblSortOrder"), Label)
            Dim intSortOrder As Integer = Utility.SafeParse(lblSortOrder.Text)
            aryIndex.Enqueue(intSortOrder)

        Next

        ' Moving toward the front: the source photo takes the first value and the photos from dest
        ' to source-1 take the rest in order. For example, positions 1..3 holding 30,20,10 with a
        ' move from 3 to 1 give the photo at 3 value 30, the photo at 1 value 20 and the photo at
        ' 2 value 10.
        If sourceIndex > destIndex Then

            ' move photo forward
            Dim objPhotoInfo As PhotoInfo = PhotoController.Get(Utility.SafeParse(CType(lstPhotoList.Items(sourceIndex).FindControl("lblphotoId"), Label).Text))
            objPhotoInfo.SortOrder = aryIndex.Dequeue
            PhotoController.QuickUpdate(objPhotoInfo)
            For j As Integer = destIndex To sourceIndex - 1
                Dim lblId As Label = CType(lstPhotoList.Items(j).FindControl("lblphotoId"), Label)
                Dim intPhotoId As Integer = Utility.SafeParse(lblId.Text)
                Dim objPhoto As PhotoInfo = PhotoController.Get(intPhotoId)
                objPhoto.SortOrder = aryIndex.Dequeue
                PhotoController.QuickUpdate(objPhoto)
            Next

        Else

            ' Moving toward the back: the photos after the source take the earlier values and the
            ' source takes the last one. A move from 1 to 3 over 30,20,10 gives the photo at 2
            ' value 30, the photo at 3 value 20 and the source value 10.
            For j As Integer = sourceIndex + 1 To destIndex
                Dim lblId As Label = CType(lstPhotoList.Items(j).FindControl("lblphotoId"), Label)
                Dim intPhotoId As Integer = Utility.SafeParse(lblId.Text)
                Dim objPhoto As PhotoInfo = PhotoController.Get(intPhotoId)
                objPhoto.SortOrder = aryIndex.Dequeue
                PhotoController.QuickUpdate(objPhoto)
            Next

            Dim objPhotoInfo As PhotoInfo = PhotoController.Get(Utility.SafeParse(CType(lstPhotoList.Items(sourceIndex).FindControl("lblPhotoId"), Label).Text))
            objPhotoInfo.SortOrder = aryIndex.Dequeue
            PhotoController.QuickUpdate(objPhotoInfo)

        End If

        ' Called once, after all sort values in the range have been saved.
        FileSystemControllerInstance.NofityChange()

    End Sub

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Sets the header control's ID and module configuration during Init, so they are in place
    ''' before Load runs.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration

    End Sub

    ''' <summary>
    ''' A drag result is posted through txtApplyDrag as "from/to" item indices, e.g. "4/1". Text
    ''' with no slash, or with the slash first, is ignored. After a move the box is cleared, so
    ''' posting the same pair again still counts as a text change.
    ''' </summary>
    Private Sub cmdApplyDrag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtApplyDrag.TextChanged

        Dim strValue As String = txtApplyDrag.Text
        If strValue.IndexOf("/") <= 0 Then Exit Sub
        Dim from As Integer = Utility.SafeParse(strValue.Split("/"c)(0))
        Dim dest As Integer = Utility.SafeParse(strValue.Split("/"c)(1))
        If from >= 0 And dest >= 0 Then
            MovePhoto(from, dest)
            BindData(False)
        End If

        txtApplyDrag.Text = ""

    End Sub

    ''' <summary>
    ''' The photo ID comes from the button's ToolTip, and Integer.Parse throws if it is not numeric.
    ''' When Delete returns False, the CannotDeleteRssPhoto message is sent to the client and the
    ''' list is not rebound.
    ''' </summary>
    Protected Sub imgDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        Dim intPhotoId As Integer = Integer.Parse(CType(sender, ImageButton).ToolTip)

        If Not PhotoController.Delete(FileSystemControllerInstance, intPhotoId) Then
            RegisterClientError_Ajax(Localize("CannotDeleteRssPhoto"))
        Else
            BindData(True)
        End If

    End Sub

    ''' <summary>
    ''' On first load, a missing selection cookie throws and is caught, leaving the saved selection
    ''' empty. The module's AlbumId is selected first and is then overridden by the cookie's album
    ''' and media type when a cookie exists. Page size and page number from the cookie are not
    ''' restored.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            If Not Page.IsPostBack Then
                Dim strCurrSelection As String = ""

                Try
                    strCurrSelection = Request.Cookies("ManageSelection").Value
                Catch ex As Exception
                    ' an exception will be thrown and handled if the cookie does not exist.
                End Try

                BindParents()
                MakeSelection(cboParentAlbum, AlbumId.ToString)

                If Not strCurrSelection = "" Then
                    Dim arySelected() As String = strCurrSelection.Split("|"c)
                    MakeSelection(cboParentAlbum, arySelected(0))
                    MakeSelection(cboMediaType, arySelected(1))
                End If

                BindData(True)

                LocalizeDropDownList(cboMediaType)

            End If

            ' These client namespace references are registered on every request, postbacks
            ' included, and only for browsers with DHTML support.
            If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn)
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
            End If

        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Both album and media type changes reset the page count and save the new selection to the
    ''' cookie.
    ''' </summary>
    Private Sub cboParentAlbum_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboParentAlbum.SelectedIndexChanged, cboMediaType.SelectedIndexChanged

        BindData(True)
        SaveCurrentSelection()

    End Sub

    Private Sub ucNumericPagination_PageChanged(ByVal page As Integer) Handles ucNumericPagination.PageChanged

        BindData(False)
        SaveCurrentSelection()

    End Sub

    Private Sub cboPageSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPageSize.SelectedIndexChanged

        BindData(True)
        SaveCurrentSelection()

    End Sub

    ''' <summary>
    ''' Synchronizes the selected album, acting as the album's creator. If that user is not found in
    ''' the portal, it acts as the portal administrator instead. The list is then rebound with the
    ''' page count reset.
    ''' </summary>
    Private Sub imgSync_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles imgSync.Click

        Dim c As New DotNetNuke.Entities.Users.UserController
        Dim objAlbum As AlbumInfo = AlbumController.Get(Utility.SafeParse(cboParentAlbum.SelectedValue))
        Dim objUser As DotNetNuke.Entities.Users.UserInfo = c.GetUser(PortalId, objAlbum.CreatedByUser)
        If objUser Is Nothing Then
            objUser = c.GetUser(PortalId, PortalSettings.AdministratorId)
        End If
        AlbumController.Synchronize(objAlbum, PortalSettings, Date.Now.AddMinutes(3), FileSystemControllerInstance, objUser)
        BindData(True)

    End Sub

    ''' <summary>
    ''' FormatedFilePaths fills the three paths by reference, and only the photo and thumbnail paths
    ''' are used. Photos render as a thumbnail linking to the full image in a new window, with Src
    ''' as alt text. Other media types render the thumbnail alone, with TnSrc as alt text.
    ''' </summary>
    Public Function GetThumb(ByVal objPhotoInfo As PhotoInfo) As String

        Dim strPhotoPath As String = ""
        Dim strTnPath As String = ""
        Dim strDimPath As String = ""
        FormatedFilePaths(objPhotoInfo, strPhotoPath, strTnPath, strDimPath)

        Dim keyvalue As String

        If objPhotoInfo.MediaType = MediaType.Photo Then
            keyvalue = "<a target='_blank' href='" & strPhotoPath & "'>" & "<img border='' alt='" & objPhotoInfo.Src & "' src='" & strTnPath & "'></a>"
        Else
            keyvalue = "<img alt='" & objPhotoInfo.TnSrc & "' src='" & strTnPath & "'>"
        End If

        Return keyvalue

    End Function

    Public Function GetAlbumOwner(ByVal intUserId As Integer) As String
        Return Utility.GetUserName(intUserId, PortalId)
    End Function

    ''' <summary>
    ''' The callback argument is pipe-delimited as "save|photoId|title|description|tags". A save is
    ''' silently refused unless the photo's album belongs to this module and the user has level 4 or
    ''' higher or Manage permission on that album. Any other mode does nothing, and every path
    ''' returns an empty string.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent

        Dim args() As String = eventArgument.Split("|"c)
        Dim mode As String = args(0)
        Select Case mode
            Case "save"
                Dim photoid As Integer = Utility.SafeParse(args(1))
                Dim objPhoto As PhotoInfo = PhotoController.Get(photoid)
                Dim objAlbum As AlbumInfo = AlbumController.Get(objPhoto.AlbumId)
                If objAlbum.ModuleId <> ModuleId OrElse Not (UserPermission >= 4 OrElse AlbumController.HasPermission(objAlbum, UserInfo, PermissionType.Manage)) Then Return ""
                objPhoto.Title = args(2)
                objPhoto.Description = args(3)
                objPhoto.TagString = args(4)
                PhotoController.Update(FileSystemControllerInstance, objPhoto)
        End Select

        Return ""

    End Function

End Class
