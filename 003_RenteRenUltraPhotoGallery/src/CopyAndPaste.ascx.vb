Imports System.Collections
Imports System.Web.UI.WebControls
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Exceptions

Partial Public MustInherit Class CopyAndPaste
    Inherits UPGControlBase

    ''' <summary>
    ''' Derived only from the current user's id, so the value stays the same for that user across
    ''' requests and sessions.
    ''' </summary>
    Public ReadOnly Property SessionId() As String
        Get
            Return MD5.EncryptString(UserId.ToString())
        End Get
    End Property

    Private Sub BindParents()
        ' Clearing first keeps a rebind from appending duplicate albums; the walk starts at parent
        ' id 0 and indent level 0, and the current album argument is passed along but never read
        ' during the walk.
        cboParentAlbum.Items.Clear()
        BindParentAlbums(0, 0, 0)
        ' The onchange handler returns false when the page script function isclickable rejects the
        ' chosen entry.
        cboParentAlbum.Attributes.Add("onchange", "if (!isclickable(this))return false;")
    End Sub

    Private Sub BindParentAlbums(ByVal intparentId As Int32, ByVal currentAlbumId As Int32, ByVal intLevel As Int32)
        Dim alInfo As ArrayList

        ' Which albums the user can paste into depends on mode and permission. Personal galleries,
        ' and community users below Admin, see only their own albums. Otherwise users at Moderator
        ' level or above see every album at this level, and content managers see the composable
        ' subset. Anyone else gets an empty list, which leaves the dropdown empty.
        If GalleryMode = RunMode.PersonalGallery Then
            alInfo = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        Else
            If GalleryMode = RunMode.Community And UserPermission < AccessTypes.Admin Then
                alInfo = AlbumController.ListByUser(ModuleId, intparentId, UserId)
            Else
                If UserPermission >= AccessTypes.Moderator Then
                    alInfo = AlbumController.List(ModuleId, intparentId)
                Else
                    If UserPermission >= AccessTypes.ContentManage Then
                        alInfo = AlbumController.ListComposable(ModuleId, UserInfo, intparentId)
                    Else
                        alInfo = New ArrayList
                    End If
                End If
            End If
        End If

        Dim objInfo As AlbumInfo
        Dim i As Integer

        For i = 0 To alInfo.Count - 1
            objInfo = CType(alInfo(i), AlbumInfo)

            ' RSS albums are not offered as targets, but their sub-albums are still walked below,
            ' so children of an RSS album can still appear.
            If Not objInfo.IsRss Then
                Dim strBlank As String
                ' Each nesting level adds four dashes; for example level 2 puts "--------" before
                ' the title.
                strBlank = "--------------------------------------------------------------------------------------------".Substring(0, (intLevel * 4))

                Dim strPhotoCount As String
                ' Albums with sub-albums show no count, while leaf albums show their photo count,
                ' as in "Holiday (12)".
                If objInfo.SubAlbums > 0 Then
                    strPhotoCount = ""
                Else
                    strPhotoCount = " (" + objInfo.Photos.ToString + ")"
                End If

                cboParentAlbum.Items.Add(New ListItem(strBlank & objInfo.Title & strPhotoCount, objInfo.ItemId.ToString))
            End If

            ' The recursion is depth-first, so each child is listed right after its parent and the
            ' flat dropdown reads in tree order.
            If objInfo.SubAlbums > 0 Then
                BindParentAlbums(objInfo.ItemId, currentAlbumId, intLevel + 1)
            End If
        Next
    End Sub


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Required by the Web Form Designer
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' The header control gets a fixed ID and the module configuration during Init, before the
        ' Load stage runs.
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = ModuleConfiguration
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The script is registered on every request, postbacks included.
        RegisterScriptLibrary("jQuery.min.js")

        Try
            Dim strDefaultAlbum As String
            ' The permission checks and the album binding run only on first load; postbacks do not
            ' rebuild the list.
            If Not Page.IsPostBack Then
                If PhotoController.CanAddNew = False Then
                    Response.Redirect(EditUrl("Activate"))
                End If

                If PhotoController.HaveQuotaToAdd(ModuleId, UserInfo) = False Then
                    Response.Redirect(EditUrl("NoQuota"))
                End If

                BindParents()
                ' With no album to paste into, the user is sent to quick album creation, with a
                ' return target pointing back to this control.
                If cboParentAlbum.Items.Count = 0 Then
                    Response.Redirect(EditUrl("Return", "CopyAndPaste", "QuickCreateAlbum"))
                End If

                Try
                    ' A missing cookie makes Request.Cookies return Nothing, so reading Value
                    ' throws and the Catch selects the last item, just as an empty cookie value
                    ' does.
                    strDefaultAlbum = Request.Cookies("DefaultAlbum").Value
                    If strDefaultAlbum <> "" Then
                        MakeSelection(cboParentAlbum, strDefaultAlbum)
                    Else
                        ' The last item is the last album in the depth-first tree order.
                        cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                    End If
                Catch exc As Exception
                    cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                End Try
            End If
        Catch exc As Exception
            'Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub


    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim title1 As String = Request.Form("title1")
        Dim description1 As String = Request.Form("description1")
        Dim tag1 As String = Request.Form("tag1")

        Dim i As Integer
        i = 0

        ' Only photos of this module created within the last ten minutes are considered.
        Dim alInfo As ArrayList = PhotoController.ListByModuleId(ModuleId, PortalId, DateTime.Now.AddMinutes(-10), DateTime.Now, False, 0)
        Dim objInfo As PhotoInfo
        Dim j As Integer
        For j = 0 To alInfo.Count - 1
            objInfo = CType(alInfo(j), PhotoInfo)
            ' Photos qualify only if their description is a single space and the current user
            ' created them. Each one gets the same title, description and tags from the posted
            ' fields title1, description1 and tag1.
            If objInfo.Description = " " And objInfo.CreatedByUser = UserId Then
                objInfo.Title = title1
                objInfo.Description = description1
                objInfo.TagString = tag1
                PhotoController.QuickUpdate(objInfo)
                i += 1
            End If
        Next
        ' The count goes back through the client error message, for example "3 images updated", or
        ' "0 images updated" when nothing matched.
        RegisterClientError(i.ToString & " images updated")
    End Sub
End Class
