' Lets a user pick media files from the portal's home folder tree and copy them into one of their
' gallery albums. On first load, Page_Load checks that adding is allowed and that quota remains,
' fills the album combo through BindParents, then builds the folder list with LoadFolders and the
' file list for the first folder. btnRight_Click and btnLeft_Click move file paths between
' lstFiles and lstSelections. btnUpload_Click copies every queued file into the chosen album and
' registers it through PhotoController. The ExistingAlbums map is built once per control instance
' and lets LoadFolders hide folders that already belong to albums.
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions

Partial Public MustInherit Class ChooseFile
    Inherits UPGControlBase

#Region " User Interface "

    ''' <summary>
    ''' Clears the combo and refills it from the top level (parent 0, depth 0), so repeated calls
    ''' never duplicate entries.
    ''' </summary>
    Private Sub BindParents()
        cboParentAlbum.Items.Clear()
        BindParentAlbums(0, 0, 0)
        cboParentAlbum.Attributes.Add("onchange", "if (!isclickable(this))return false;")
    End Sub

    ''' <summary>
    ''' Walks the album tree depth first, so each child is listed directly under its parent. The
    ''' permission level and gallery mode decide whether the user sees only their own albums, every
    ''' album, or only the albums they may compose in. currentAlbumId is passed down unchanged.
    ''' </summary>
    Private Sub BindParentAlbums(ByVal intparentId As Integer, ByVal currentAlbumId As Integer, ByVal intLevel As Integer)
        Dim arrAlbums As ArrayList

        If GalleryMode = RunMode.PersonalGallery Then
            arrAlbums = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        ElseIf GalleryMode = RunMode.Community And UserPermission < 5 Then
            arrAlbums = AlbumController.ListByUser(ModuleId, intparentId, UserId)
        Else
            If UserPermission >= PermissionType.Administering Then
                arrAlbums = AlbumController.List(ModuleId, intparentId)
            ElseIf UserPermission >= PermissionType.Composing Then
                arrAlbums = AlbumController.ListComposable(ModuleId, UserInfo, intparentId)
            Else
                arrAlbums = New ArrayList()
            End If
        End If

        For Each album As AlbumInfo In arrAlbums
            If Not album.IsRss Then
                ' Indents four dashes per depth level; for example, depth 2 gives eight dashes
                ' before the title.
                Dim strSpace As String = "--------------------------------------------------------------------------------------------".Substring(0, intLevel * 4)
                Dim strPhotos As String = ""
                ' The photo count appears only on albums without sub-albums, because
                ' btnUpload_Click accepts only such albums as targets.
                If album.SubAlbums <= 0 Then
                    strPhotos = " (" & album.Photos.ToString & ")"
                End If
                cboParentAlbum.Items.Add(New ListItem(strSpace & album.Title & strPhotos, album.ItemId.ToString))
            End If
            ' Recursion runs even for RSS albums, so their non-RSS children still appear although
            ' the RSS album itself is not listed.
            If album.SubAlbums > 0 Then
                BindParentAlbums(album.ItemId, currentAlbumId, intLevel + 1)
            End If
        Next
    End Sub

#End Region

#Region " FIle Selection "

    '----------------------------------------------------------------------------------
    'LoadFolders
    'This Method will Load all folders (and recursively their subfolders to any depth) 
    'in the portal home folder and add them to the directory list.
    '----------------------------------------------------------------------------------
    Public Function LoadFolders(ByVal strFolderToStart As String) As Integer
        ' Returns the number of folders in this subtree, this one included, that directly hold
        ' supported media; a caller keeps its own entry only when this count is above zero.
        Dim dirsTemp As New DirectoryInfo([PortalSettings].HomeDirectoryMapPath & strFolderToStart)
        Dim intSubFolders As Integer = 0
        Dim intRootItemIndex As Integer

        ' A folder with media is kept for good (-1). Otherwise its index is remembered so the
        ' entry can be withdrawn if no descendant holds media either.
        If HasMedias(strFolderToStart) Then
            AddFolderItem(strFolderToStart, lstDirectories)
            intRootItemIndex = -1
        Else
            AddFolderItem(strFolderToStart, lstDirectories)
            intRootItemIndex = lstDirectories.Items.Count - 1
        End If

        For Each objDir As DirectoryInfo In dirsTemp.GetDirectories
            Dim item As New ListItem
            Dim strfolder As String = strFolderToStart & "/" & objDir.Name
            ' For the root call the folder starts as "", so "" & "/" & "pics" gives "/pics", and
            ' stripping the slash yields "pics".
            If strfolder.StartsWith("/") Then strfolder = strfolder.Remove(0, 1)
            If strfolder.EndsWith("/") Then strfolder = strfolder.Remove(strfolder.Length, 1)

            If Not chkIncludeUMGFolders.Checked Then
                ' Album paths in ExistingAlbums use backslashes, so the slash form is converted
                ' before lookup; Hashtable string keys match case-sensitively.
                If ExistingAlbums.Contains(strfolder.Replace("/", "\")) Then
                    Continue For
                End If
            End If

            intSubFolders += LoadFolders(strfolder)
        Next

        ' When no descendant counted, each of their entries was already removed by the recursive
        ' calls, so the remembered index still points at this folder's entry.
        If intSubFolders <= 0 And intRootItemIndex >= 0 Then
            lstDirectories.Items.RemoveAt(intRootItemIndex)
        End If
        ' Example: a root without media holding "a" with media. "a" returns 1, so the root entry
        ' stays and the root returns 1.
        If intRootItemIndex < 0 Then intSubFolders += 1
        Return intSubFolders
    End Function

    ''' <summary>
    ''' Stops at the first extension filter that matches a file directly in the folder; subfolders
    ''' are not searched.
    ''' </summary>
    Private Function HasMedias(ByVal folder As String) As Boolean
        If folder.StartsWith("/") Then folder = folder.Remove(0, 1)
        For Each filter As String In GetSupportedMediaExtensions()
            Dim objfiles() As String = Directory.GetFiles(PortalSettings.HomeDirectoryMapPath & folder, Trim(filter))
            If objfiles.Length > 0 Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' The root folder is shown as a localized "&lt;PortalRoot&gt;" label, but its value stays the
    ''' empty relative path, which the handlers append to the home directory.
    ''' </summary>
    Private Sub AddFolderItem(ByVal folder As String, ByVal lstDirectories As DropDownList)
        Dim item As New ListItem
        If folder.StartsWith("/") Then folder = folder.Remove(0, 1)
        If folder = "" Then
            item.Text = "<" & Localize("PortalRoot") & ">"
        Else
            item.Text = folder
        End If

        item.Value = folder
        lstDirectories.Items.Add(item)
    End Sub

    Private _existingAlbums As Hashtable
    ''' <summary>
    ''' Built lazily on first use from every album in the portal. Each album's folder and its
    ''' thumbs, large, mp3, Downloads and Cache subfolders are keyed to the album id, so LoadFolders
    ''' can skip them when the checkbox is unchecked.
    ''' </summary>
    Private ReadOnly Property ExistingAlbums() As Hashtable
        Get
            If _existingAlbums Is Nothing Then
                _existingAlbums = New Hashtable()
                Dim arrAlbums As ArrayList = AlbumController.ListByPortal(PortalId)
                For Each album As AlbumInfo In arrAlbums
                    ' Several albums may share a ServerPath; only the first one's keys are added.
                    If Not _existingAlbums.Contains(album.ServerPath) Then
                        _existingAlbums.Add(album.ServerPath, album.ItemId)
                        _existingAlbums.Add(album.ServerPath & "\thumbs", album.ItemId)
                        _existingAlbums.Add(album.ServerPath & "\large", album.ItemId)
                        _existingAlbums.Add(album.ServerPath & "\mp3", album.ItemId)
                        _existingAlbums.Add(album.ServerPath & "\Downloads", album.ItemId)
                        _existingAlbums.Add(album.ServerPath & "\Cache", album.ItemId)
                    End If
                Next
            End If
            Return _existingAlbums
        End Get
    End Property

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region " Handlers "

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        InitializeComponent()
        ' The header gets a fixed ID and this module's configuration before it loads.
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registered on every request, postbacks included.
        RegisterScriptLibrary("jQuery.min.js")
        Try
            If Not Page.IsPostBack Then
                ' Each of the three checks redirects away when it fails: adding not allowed, no
                ' quota left, or no album the user can target. The last one sends the user to
                ' quick album creation with return parameters pointing back here.
                If PhotoController.CanAddNew = False Then
                    Response.Redirect(EditUrl("Activate"))
                End If
                If PhotoController.HaveQuotaToAdd(ModuleId, UserInfo) = False Then
                    Response.Redirect(EditUrl("NoQuota"))
                End If

                BindParents()
                If cboParentAlbum.Items.Count = 0 Then
                    Response.Redirect(EditUrl("Return", "ChooseFile", "QuickCreateAlbum"))
                End If

                Try
                    ' If the cookie is missing, Request.Cookies returns Nothing and .Value throws;
                    ' the catch below then falls back to the last album in the list.
                    Dim strAlbumId As String = Request.Cookies("DefaultAlbum").Value
                    If strAlbumId <> "" Then
                        MakeSelection(cboParentAlbum, strAlbumId)
                    Else
                        cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                    End If
                Catch ex As Exception
                    cboParentAlbum.SelectedIndex = cboParentAlbum.Items.Count - 1
                End Try

                LoadFolders("")
                ' Called directly so the file list matches the folder the drop-down shows first;
                ' with no explicit selection a DropDownList reports its first item.
                lstDirectories_SelectedIndexChanged(Nothing, Nothing)
            End If
        Catch exc As System.Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Try
            ' A negative id is treated as no album chosen.
            Dim intAlbumId As Integer = SafeParse(cboParentAlbum.SelectedValue)

            If intAlbumId < 0 Then
                RegisterClientError(Localize("PleaseSelectAnAlbum"))
                Exit Sub
            End If

            Dim prntAlbum As AlbumInfo = AlbumController.Get(intAlbumId)
            If Not AlbumController.HasPermission(prntAlbum, UserInfo, PermissionType.Composing) Then
                RegisterClientError(Localize("NoPermissionInThisAlbum"))
                Exit Sub
            End If

            ' Albums that contain sub-albums only group other albums and cannot receive files.
            If prntAlbum.SubAlbums > 0 Then
                RegisterClientError(Localize("AlbumNotSelectable"))
                Exit Sub
            End If

            ' The album is remembered for the next visit before the empty-queue check, so the
            ' choice persists even when nothing is uploaded.
            Response.Cookies.Add(New HttpCookie("DefaultAlbum", prntAlbum.ItemId.ToString))

            If lstSelections.Items.Count < 1 Then
                RegisterClientError(Localize("NoPhotosUploaded"))
                Exit Sub
            End If

            Dim fso As New FileSystemController([PortalSettings], prntAlbum.ModuleId)
            If Me(UPGSettingKey_String.WatermarkImage) <> "" Then
                ' The watermark file lives under the module's own server path, which is converted
                ' to backslashes and placed under the portal home's physical path.
                fso.WaterMark = [PortalSettings].HomeDirectoryMapPath & ServerPath.Replace("/", "\") & "\" & Me(UPGSettingKey_String.WatermarkImage)
                fso.WMPosition = Me(UPGSettingKey_String.WatermarkPosition)
            End If

            Dim intAdded As Integer = 0
            Dim strDir As String = [PortalSettings].HomeDirectoryMapPath & prntAlbum.ServerPath & "\"
            For intNum As Integer = 0 To lstSelections.Items.Count - 1
                Dim intValue As String = UserInfo.UserID.ToString
                ' The copy is named with the uploader's user id as a prefix. For example, user 7
                ' adding ".../pics/a.jpg" gets "7.a.jpg" in the album folder, so different users'
                ' files with the same name do not collide.
                Dim strPhotoPath As String = Path.Combine(strDir, intValue & "." & System.IO.Path.GetFileName(lstSelections.Items(intNum).Value))

                ' File.Copy does not overwrite. A target that already exists was copied into
                ' this album before, so that file is skipped.
                If File.Exists(strPhotoPath) Then Continue For
                ' Item values are virtual paths built in lstDirectories_SelectedIndexChanged, so
                ' they are mapped to physical paths before copying.
                File.Copy(Server.MapPath(lstSelections.Items(intNum).Value), strPhotoPath)

                PhotoController.Add(fso, prntAlbum, New IO.FileInfo(strPhotoPath), UserInfo)
                intAdded += 1
            Next

            ' The queue is emptied whether or not any file was actually added.
            lstSelections.Items.Clear()

            If intAdded > 0 Then
                ' RegisterClientError is also used for the success message, with [TOTAL] replaced
                ' by the count.
                RegisterClientError(Localize("XPhotosAdded").Replace("[TOTAL]", intAdded.ToString))
            Else
                RegisterClientError(Localize("NoPhotosUploaded"))
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        SimpleReturn()
    End Sub

    Private Sub lstDirectories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDirectories.SelectedIndexChanged
        ' Runs one directory search per supported extension; each item's text is "[MediaType] -
        ' name", and its value is the file's virtual path under the portal home.
        lstFiles.Items.Clear()
        For Each filter As String In GetSupportedMediaExtensions()
            Dim objfiles() As String = Directory.GetFiles(PortalSettings.HomeDirectoryMapPath & lstDirectories.SelectedValue, Trim(filter))
            For intFileCounter As Integer = 0 To objfiles.Length - 1
                Dim strFileName As String = System.IO.Path.GetFileName(objfiles(intFileCounter))
                Dim mtType As MediaType = GetMediaType(strFileName)
                lstFiles.Items.Add(New System.Web.UI.WebControls.ListItem("[" & mtType.ToString & "] - " & strFileName, PortalSettings.HomeDirectory & lstDirectories.SelectedValue & "/" & strFileName))
            Next
        Next
    End Sub

    Private Sub btnRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRight.Click
        Try
            If lstFiles.SelectedValue <> "" Then
                Dim strName As String = lstFiles.SelectedItem.Text
                Dim strPath As String = lstFiles.SelectedValue

                ' Selections are deduplicated by virtual path. A file already queued is
                ' highlighted instead of being added again.
                If lstSelections.Items.FindByValue(strPath) Is Nothing Then
                    Dim strResult As String = ""

                    If strName.StartsWith("[" & MediaType.Image.ToString & "]") Then
                        ' The image is opened only to read its size, then disposed at once so the
                        ' file is released for the later copy.
                        Dim objbitmap As System.Drawing.Image = Drawing.Bitmap.FromFile(Server.MapPath(strPath), False)
                        Dim intW As Integer = objbitmap.Width
                        Dim intH As Integer = objbitmap.Height
                        objbitmap.Dispose()

                        ' Rewrites "[Image] - a.jpg" as "[Image 800 x 600] - a.jpg" by keeping
                        ' everything after the first "]".
                        strName = "[" & MediaType.Image.ToString & " " & intW.ToString & " x " & intH.ToString & "]" & strName.Substring(strName.IndexOf("]") + 1)
                    End If

                    lstSelections.Items.Add(New System.Web.UI.WebControls.ListItem(strName, strPath))
                Else
                    lstSelections.SelectedIndex = -1
                    lstSelections.Items.FindByValue(strPath).Selected = True
                End If
            End If
        Catch exc As Exception
            ' failed to retrieve image file data
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeft.Click
        ' An empty SelectedValue means nothing is selected, so there is nothing to remove.
        If lstSelections.SelectedValue <> "" Then
            lstSelections.Items.RemoveAt(lstSelections.SelectedIndex)
        End If
    End Sub

    Private Sub chkIncludeUMGFolders_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIncludeUMGFolders.CheckedChanged
        ' Rebuilds the folder list from the root so folders that belong to albums are shown or
        ' hidden according to the new checkbox state.
        lstDirectories.Items.Clear()
        LoadFolders("")
    End Sub

#End Region

End Class
