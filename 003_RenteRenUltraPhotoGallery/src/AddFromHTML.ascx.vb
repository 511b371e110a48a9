Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.FileSystem
Imports System.Web

''' -----------------------------------------------------------------------------
''' <summary>
''' Adding media from HTML code
''' </summary>
''' <remarks>
''' </remarks>
Partial Public MustInherit Class AddFromHTML
    Inherits UPGControlBase

#Region " Windows Form Designer generated code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' The header control gets its ID and module configuration during Init, so they are set
        ' before the Load phase.
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
    End Sub

#End Region

    Private Sub BindParents()
        ' The list is cleared first, so repeated binding does not duplicate entries. Filling
        ' starts at parent 0 with indent level 0.
        cboParentAlbum.Items.Clear()
        BindParentAlbums(0, 0, 0)
        ' The onchange handler cancels a selection when the client-side isclickable check returns
        ' false.
        cboParentAlbum.Attributes.Add("onchange", "if (!isclickable(this))return false;")

    End Sub

    ''' <summary>
    ''' Recursion fills the drop-down depth-first, so each album's sub-albums appear directly
    ''' beneath it.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        Dim ar As ArrayList

        ' The album source depends on mode and permission. A personal gallery, or a community
        ' gallery with permission below Manage, lists the user's own albums. Our_Gallery or higher
        ' lists all albums. View or higher lists albums the user may compose in. Anything else
        ' gives an empty list.
        If GalleryMode = RunMode.PersonalGallery Then
            ar = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        Else
            If GalleryMode = RunMode.Community And UserPermission < PermissionType.Manage Then
                'An ordinary user in a community gallery
                ar = AlbumController.ListByUser(ModuleId, intparentId, UserId)
            Else
                If UserPermission >= PermissionType.Our_Gallery Then
                    'For admin, show all albums
                    ar = AlbumController.List(ModuleId, intparentId)
                Else
                    'List albums created by current user or he have composing permissions to
                    If UserPermission >= PermissionType.View Then
                        ar = AlbumController.ListComposable(ModuleId, UserInfo, intparentId)
                    Else
                        ar = New ArrayList()
                    End If
                End If
            End If
        End If

        For i As Integer = 0 To ar.Count - 1
            Dim objAlbum As AlbumInfo = CType(ar(i), AlbumInfo)

            ' RSS albums are left out of the list, but their sub-albums are still visited by the
            ' recursion below.
            If Not objAlbum.IsRss Then
                ' Each nesting level adds four dashes, e.g. level 2 prefixes eight dashes to the
                ' title.
                Dim strDash As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)

                Dim strPhotoCount As String

                ' Albums holding sub-albums show no count. Leaf albums show their photo count,
                ' e.g. "Trips (12)".
                If objAlbum.SubAlbums > 0 Then
                    strPhotoCount = ""
                Else
                    strPhotoCount = " (" & objAlbum.Photos.ToString & ")"
                End If

                cboParentAlbum.Items.Add(New System.Web.UI.WebControls.ListItem(strDash & objAlbum.Title & strPhotoCount, objAlbum.ItemId.ToString))
            End If

            If objAlbum.SubAlbums > 0 Then
                BindParentAlbums(objAlbum.ItemId, currentAlbumId, intLevel + 1)
            End If
        Next i
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The script library is registered on every request, including postbacks and before the
        ' error handling starts.
        RegisterScriptLibrary("jQuery.min.js")

        Try
            If Page.IsPostBack = False Then
                ' Each check sends the user elsewhere. Adding disallowed goes to Activate, no
                ' quota goes to NoQuota, and no listed albums goes to QuickCreateAlbum with return
                ' parameters pointing back here.
                If PhotoController.CanAddNew = False Then
                    Response.Redirect(EditUrl("Activate"))
                End If

                If PhotoController.HaveQuotaToAdd(ModuleId, UserInfo) = False Then
                    Response.Redirect(EditUrl("NoQuota"))
                End If

                BindParents()
                If cboParentAlbum.Items.Count = 0 Then
                    Response.Redirect(EditUrl("Return", "AddFromHTML", "QuickCreateAlbum"))
                End If

                Try
                    ' A missing cookie makes .Value throw on Nothing. The Catch then selects the
                    ' last album, the same fallback used for an empty cookie value.
                    Dim strDefaultAlbumId As String = Me.Request.Cookies("DefaultAlbum").Value
                    If strDefaultAlbumId <> "" Then
                        GlbControlBase.MakeSelection(cboParentAlbum, strDefaultAlbumId)
                    Else
                        cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                    End If
                Catch exc As Exception
                    cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                End Try

                LocalizeDropDownList(rdoMediaType)
            End If

        Catch exc As Exception    'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        Try
            ' A negative parsed value means no valid album is selected, and the upload stops with
            ' a message.
            Dim ParentId As Integer = Utility.SafeParse(cboParentAlbum.SelectedValue)

            If ParentId < 0 Then
                RegisterClientError(Localize("PleaseSelectAnAlbum"))
                Return
            End If

            Dim album As AlbumInfo = AlbumController.Get(ParentId)

            If Not AlbumController.HasPermission(album, UserInfo, PermissionType.Composing) Then
                RegisterClientError(Localize("NoPermissionInThisAlbum"))
                Return
            End If

            ' Albums with sub-albums cannot receive media, matching the list above, where such
            ' albums show no photo count.
            If album.SubAlbums > 0 Then
                RegisterClientError(Localize("AlbumNotSelectable"))
                Return
            End If

            ' The cookie is written before the HTML check, so the chosen album is remembered even
            ' when the content is then rejected.
            Me.Response.Cookies.Add(New HttpCookie("DefaultAlbum", album.ItemId.ToString))

            If txtHtmlContent.Text.Trim() = "" Then
                RegisterClientError(Localize("HtmlCodeRequired"))
                Return
            End If

            Dim objFiles As New FileSystemController(PortalSettings, album.ModuleId)

            Dim mt As MediaType

            ' If the selected value is none of video, audio or flash, mt keeps the MediaType
            ' default value.
            If rdoMediaType.SelectedValue = "video" Then
                mt = MediaType.Video
            Else
                If rdoMediaType.SelectedValue = "audio" Then
                    mt = MediaType.Audio
                Else
                    If rdoMediaType.SelectedValue = "flash" Then
                        mt = MediaType.Flash
                    End If
                End If
            End If

            ' A positive result means success. -2 reports unsupported HTML code. Any other
            ' non-positive result shows no message.
            Dim iRes As Integer = PhotoController.Add(objFiles, album, txtTitle.Text, txtHtmlContent.Text, mt, UserInfo, False)

            If iRes > 0 Then
                ' One HTML snippet adds exactly one item, so "[TOTAL]" is replaced with 1.
                RegisterClientError(Localize("XPhotosAdded").Replace("[TOTAL]", 1.ToString))

                ' Title and content are cleared for the next entry, while the album selection
                ' stays unchanged.
                txtHtmlContent.Text = ""
                txtTitle.Text = ""
                Return
            End If

            Select Case (iRes)
                Case -2
                    RegisterClientError(Localize("HtmlCodeNotSupported"))
            End Select
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCancel.Click
        SimpleReturn()
    End Sub
End Class
