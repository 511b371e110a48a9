Imports System.IO
Imports System.Web
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common.Utilities.FileSystemUtils
Imports DotNetNuke.Common

''' <summary>
''' Lists the files attached to the current article (ItemID) and lets the user add, edit, remove or
''' delete them. A new file comes either from the upload box FileCtl or from the URL picker ctlFile,
''' depending on AllUserSelectFile. The record being edited is kept in view state through EditID, so
''' it survives the postback between clicking Edit and clicking Update.
''' </summary>
Public Class ctlAttachedFile
    Inherits EditConotrolBase

    Protected WithEvents lbSaveArticle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbFiles As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbFile As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstFile As Global.System.Web.UI.WebControls.DataList
    Protected WithEvents lblFileURL As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents FileCtl As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents ctlFile As Global.DotNetNuke.UI.UserControls.UrlControl
    Protected WithEvents lbURL As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTitle As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtTitle As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lbViewOrder As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtViewOrder As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents CompareValidator1 As Global.System.Web.UI.WebControls.CompareValidator
    Protected WithEvents lbViewFileRoles As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents chkViewRoles As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAdd As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdReset As Global.System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Resource file name passed to GetResourceFile for every label and button text set in Refresh.
    ''' </summary>
    Dim Myfilename As String = "ctlAttachedFile.ascx"
    ''' <summary>
    ''' An absent or empty module setting gives False, so the plain upload box is the default
    ''' picker; any other value goes through CBool.
    ''' </summary>
    Private ReadOnly Property AllUserSelectFile As Boolean
        Get
            If CStr(Me.Settings("AllUserSelecteFile")) <> "" Then
                Return CBool(Me.Settings("AllUserSelecteFile"))
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Created in Page_Load only when a parent module is set; used by the Delete command and passed
    ''' to SaveToS3 when a new upload is saved.
    ''' </summary>
    Private _wrapper As S3Wrapper

#Region " Event Handlers "

    ''' <summary>
    ''' Load runs before postback event handlers in the page lifecycle, so _wrapper is already set
    ''' when ItemCommand or the button clicks run.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not _ParentModule Is Nothing Then
                Refresh(False)
                '* set up s3 wrapper
                _wrapper = New S3Wrapper(Me.ModuleID)
            End If
        Catch exc As Exception    'Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Sets every localized text, then chooses what to show; isReset = True clears the form even on
    ''' a postback, where a plain load would keep the typed values.
    ''' </summary>
    Public Sub Refresh(ByVal isReset As Boolean)
        lbSaveArticle.Text = Localization.GetString("lbSaveArticle.Text", Localization.GetResourceFile(Me, Myfilename))
        lbFile.Text = Localization.GetString("lblFiles.Text", Localization.GetResourceFile(Me, Myfilename))
        lblFileURL.Text = Localization.GetString("lblURL.Text", Localization.GetResourceFile(Me, Myfilename))
        lblFileURL.HelpText = Localization.GetString("lblURL.Help", Localization.GetResourceFile(Me, Myfilename))
        lblTitle.Text = Localization.GetString("lblTitle.Text", Localization.GetResourceFile(Me, Myfilename))
        lblTitle.HelpText = Localization.GetString("lblTitle.Help", Localization.GetResourceFile(Me, Myfilename))
        lbViewOrder.Text = Localization.GetString("lblViewOrder.Text", Localization.GetResourceFile(Me, Myfilename))
        lbViewOrder.HelpText = Localization.GetString("lblViewOrder.Help", Localization.GetResourceFile(Me, Myfilename))
        lbViewFileRoles.Text = Localization.GetString("lbViewFileRoles.Text", Localization.GetResourceFile(Me, Myfilename))
        lbViewFileRoles.HelpText = Localization.GetString("lbViewFileRoles.Help", Localization.GetResourceFile(Me, Myfilename))
        cmdAdd.Text = Localization.GetString("cmdAdd.Text", Localization.GetResourceFile(Me, Myfilename))
        cmdUpdate.Text = Localization.GetString("cmdUpdate.Text", Localization.GetResourceFile(Me, Myfilename))
        cmdReset.Text = Localization.GetString("cmdReset.Text", Localization.GetResourceFile(Me, Myfilename))

        ' With no article saved yet there is no ArticleID to attach to, so only lbSaveArticle is
        ' shown and the file table stays hidden.
        If Null.IsNull(ItemID) Then
            lbSaveArticle.Visible = True
            tbFiles.Visible = False
        Else
            lbSaveArticle.Visible = False
            tbFiles.Visible = True
            ' Exactly one of the two pickers is visible; UpdateAndAdd relies on FileCtl.Visible to
            ' decide whether a chosen file is required.
            If AllUserSelectFile = True Then
                ctlFile.Visible = True
                FileCtl.Visible = False
            Else
                ctlFile.Visible = False
                FileCtl.Visible = True
            End If
            tbFiles.Visible = True
            ' The list is rebound on every load, and handlers that change data rebind again
            ' afterwards so the changes show in the same response.
            BindData()
            ' On a first visit or an explicit reset the form is cleared; on an ordinary postback
            ' the entered values are kept for UpdateAndAdd to read.
            If Not Page.IsPostBack Or isReset Then
                DoReset()
            End If

        End If
    End Sub
    ''' <summary>
    ''' For Delete, Remove and Edit the CommandArgument is the file id; a non-numeric argument
    ''' leaves fileid as NullInteger. Any other command name treats the argument as a URL and
    ''' redirects to it.
    ''' </summary>
    Private Sub lstFile_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstFile.ItemCommand
        Dim fileid As Integer = Null.NullInteger
        If IsNumeric(e.CommandArgument) Then
            fileid = Integer.Parse(e.CommandArgument.ToString)
        End If
        Dim objDNNArticleFileController As New DNNArticleFileController
        ' The record is read before any delete so its URL is still known when the stored file is
        ' removed.
        Dim objDNNArticleFileInfo As DNNArticleFileInfo = objDNNArticleFileController.GetDNNArticleFile(fileid)
        Select Case e.CommandName
            ' Delete removes both the record and the stored file; Remove, below, deletes only the
            ' record and leaves the file in place.
            Case "Delete"
                objDNNArticleFileController.DeleteDNNArticleFile(fileid)
                If objDNNArticleFileInfo IsNot Nothing Then
                    If objDNNArticleFileInfo.URL.IndexOf("://s3") > 0 Then
                        _wrapper.DeleteFile(objDNNArticleFileInfo.URL)
                    Else
                        Dim FilePath As String = Request.MapPath(PortalSettings.HomeDirectory & objDNNArticleFileInfo.URL)
                        Try
                            File.Delete(FilePath)
                        Catch exc As Exception

                        End Try
                    End If

                    DoReset()
                End If
            Case "Remove"
                objDNNArticleFileController.DeleteDNNArticleFile(fileid)
                DoReset()
            ' Copies the record into the form and stores its ItemId in EditID. A ViewOrder of 0 or
            ' less leaves the box as DoReset left it. Both pickers are hidden and the URL is shown
            ' only as text, because UpdateAndAdd sets the URL only for new records.
            Case "Edit"
                If objDNNArticleFileInfo IsNot Nothing Then
                    txtTitle.Text = objDNNArticleFileInfo.Title
                    If objDNNArticleFileInfo.ViewOrder > 0 Then
                        txtViewOrder.Text = objDNNArticleFileInfo.ViewOrder.ToString
                    End If
                    InitRole(objDNNArticleFileInfo.ViewRoles, chkViewRoles, PortalID)
                    EditID = objDNNArticleFileInfo.ItemId

                    cmdReset.Visible = True
                    cmdUpdate.Visible = True
                    cmdAdd.Visible = False
                    ctlFile.Visible = False
                    FileCtl.Visible = False
                    lbURL.Visible = True
                    lbURL.Text = objDNNArticleFileInfo.URL
                End If
            Case Else
                ' Redirect with endResponse True ends the request here, so the BindData call below
                ' is not reached for this case.
                Response.Redirect(CType(e.CommandArgument, String), True)
        End Select
        ' Rebinds so a Remove or Delete disappears from the list in the same response.
        BindData()
    End Sub

    ''' <summary>
    ''' NullInteger means the form is adding a new file; any other value is the id of the record
    ''' being edited. It is stored under the view state key "EditStatus".
    ''' </summary>
    Private Property EditID() As Integer
        Get
            If Me.ViewState("EditStatus") IsNot Nothing Then
                Return CType(Me.ViewState("EditStatus"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal value As Integer)
            Me.ViewState("EditStatus") = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the download link by prefixing the portal home directory and turning backslashes into
    ''' slashes, then passing the path to LinkClick for this tab and module. For example,
    ''' "Files\a.pdf" becomes HomeDirectory &amp; "Files/a.pdf" before LinkClick.
    ''' </summary>
    Protected Function GetFileURL(ByVal URL As String) As String

        Dim objurl As String
        objurl = PortalSettings.HomeDirectory & URL
        objurl = DotNetNuke.Common.Globals.LinkClick(objurl.Replace("\", "/"), TabID, Me.ModuleID, False)

        Return objurl

    End Function

    ''' <summary>
    ''' Add and Update share one handler; UpdateAndAdd uses EditID to tell which one was clicked.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click, cmdAdd.Click
        UpdateAndAdd()
    End Sub

    ''' <summary>
    ''' Loads only the files whose article is the current ItemID.
    ''' </summary>
    Private Sub BindData()

        Dim objDNNArticleFileController As New DNNArticleFileController()
        lstFile.DataSource = objDNNArticleFileController.GetDNNArticleFileByArticle(ItemID)
        lstFile.DataBind()
    End Sub

    ''' <summary>
    ''' Returns an empty string on success, or one or more messages, each starting with
    ''' "&lt;br&gt;". Failures are reported through the return value rather than thrown.
    ''' </summary>
    Public Function UploadFile(ByVal RootPath As String, _
                        ByVal FolderPath As String, _
                        ByVal objHtmlInputFile As System.Web.HttpPostedFile, _
                        ByVal NewFileName As String) As String

        Dim _portalSettings As PortalSettings = PortalController.GetCurrentPortalSettings
        Dim objPortals As New PortalController
        Dim fileExtension, strFileName, FileExtensions, Message As String
        Message = ""
        strFileName = RootPath & NewFileName
        ' The extension is taken without its dot, so "123report.PDF" gives "PDF".
        fileExtension = Replace(Path.GetExtension(strFileName), ".", "")
        ' The allowed list is upper-cased and searched as ",LIST" for ",EXT". For example, "PDF"
        ' is found in ",JPG,PDF". Pages whose parent is the host tab skip both this check and the
        ' space check.
        FileExtensions = _portalSettings.HostSettings("FileExtensions").ToString.ToUpper
        '检查磁盘空间       
        If (objPortals.GetPortalSpaceUsedBytes(_portalSettings.PortalId) + objHtmlInputFile.ContentLength) / 1000000 <= _portalSettings.HostSpace _
            Or _portalSettings.HostSpace = 0 Or _portalSettings.ActiveTab.ParentId = _portalSettings.SuperTabId Then
            '检查文件类型
            If InStr(1, "," & FileExtensions.ToUpper, "," & fileExtension.ToUpper) <> 0 _
                Or _portalSettings.ActiveTab.ParentId = _portalSettings.SuperTabId Then
                ' An existing file with the same name is made writable and deleted before the
                ' upload is saved. The new file is then registered in the DNN file table under
                ' FolderPath.
                Try
                    '删除旧文件
                    If File.Exists(strFileName) Then
                        File.SetAttributes(strFileName, FileAttributes.Normal)
                        File.Delete(strFileName)
                    End If
                    '保存新文件
                    objHtmlInputFile.SaveAs(strFileName)

                    '将文件信息加到数据库
                    Dim objFileController As New DotNetNuke.Services.FileSystem.FileController
                    Dim objFolderInfo As DotNetNuke.Services.FileSystem.FolderInfo
                    Dim objFolderController As New DotNetNuke.Services.FileSystem.FolderController
                    objFolderInfo = objFolderController.GetFolder(PortalID, FolderPath, False)
                    ' Width and height are passed as 0.
                    objFileController.AddFile(PortalID, NewFileName, fileExtension, objHtmlInputFile.ContentLength, 0, 0, objHtmlInputFile.ContentType, FolderPath, objFolderInfo.FolderID, True)
                Catch exc As Exception
                    Message &= "<br>" & exc.Message
                End Try
            Else
                ' The allowed list is shown by turning each comma into ", *.". For example,
                ' "JPG,PDF" is shown as "JPG, *.PDF".
                Message &= "<br>" & String.Format(Localization.GetString("RestrictedFileType"), strFileName, Replace(FileExtensions, ",", ", *."))
            End If
        Else
            ' The space test adds the upload size to the portal's used bytes and divides by
            ' 1,000,000, treating HostSpace as megabytes; a HostSpace of 0 skips the limit. For
            ' example, 95,000,000 used plus 6,000,000 uploaded gives 101 against a limit of 100,
            ' so this message is returned.
            Message &= "<br>" & String.Format(Localization.GetString("DiskSpaceExceeded"), strFileName)
        End If

        Return Message
    End Function

    ''' <summary>
    ''' Adding requires a title, plus a chosen file when the upload box is shown; editing requires
    ''' only a title. Otherwise the method returns without saving or showing a message.
    ''' </summary>
    Private Sub UpdateAndAdd()
        Try
            If Null.IsNull(EditID) Then
                If txtTitle.Text = "" Or (FileCtl.Value = "" And FileCtl.Visible = True) Then
                    Exit Sub
                End If
            ElseIf txtTitle.Text = "" Then
                Exit Sub

            End If
            Dim objDNNArticleFileController As New DNNArticleFileController
            Dim objDNNArticleFileInfo As DNNArticleFileInfo
            If Null.IsNull(EditID) Then
                objDNNArticleFileInfo = New DNNArticleFileInfo()
            Else
                ' Editing starts from the stored record, so fields the form does not touch, such
                ' as URL, keep their saved values.
                objDNNArticleFileInfo = objDNNArticleFileController.GetDNNArticleFile(EditID)
            End If
            ' A blank box leaves ViewOrder as it was on the loaded or new record.
            If txtViewOrder.Text <> "" Then
                objDNNArticleFileInfo.ViewOrder = Integer.Parse(txtViewOrder.Text)
            End If
            objDNNArticleFileInfo.Title = txtTitle.Text
            objDNNArticleFileInfo.ViewRoles = GetRoleFromControl(chkViewRoles, "Administrators")
            If Null.IsNull(EditID) Then


                ' The file location is set only for new records. With the picker, an empty URL
                ' aborts the save entirely.
                If AllUserSelectFile Then
                    If ctlFile.Url <> "" Then
                        objDNNArticleFileInfo.URL = GetURL(ctlFile.Url, PortalID)
                    Else
                        Exit Sub
                    End If
                Else
                    If FileCtl.Value <> "" Then
                        ' Physical folder for uploads: the portal home directory plus the
                        ' UploadFileDefaultPath module setting.
                        Dim savepath As String = Request.MapPath(PortalSettings.HomeDirectory & CStr(Me.Settings("UploadFileDefaultPath")))
                        '如果目录不存在，就建立
                        If Not Directory.Exists(savepath) Then
                            ' Creates the folder on disk and registers it with a trailing "/". A
                            ' failure here does not stop the upload below from being tried.
                            Try
                                '建立目录
                                Directory.CreateDirectory(savepath)
                                '将目录信息加到数据库
                                Dim objFolderController As New DotNetNuke.Services.FileSystem.FolderController
                                objFolderController.AddFolder(PortalID, CStr(Me.Settings("UploadFileDefaultPath")) & "/")
                            Catch exc As Exception
                                exc = exc
                            End Try
                        End If
                        Dim fielname As String = ""
                        Dim Message As String
                        ' Prefixing Now.Ticks gives repeated uploads of the same file distinct
                        ' names, in the form "<ticks>report.pdf".
                        fielname = Now.Ticks.ToString & Path.GetFileName(FileCtl.PostedFile.FileName)
                        Message = UploadFile(savepath & "/", CStr(Me.Settings("UploadFileDefaultPath")), FileCtl.PostedFile, fielname)
                        ' Stored relative to the portal home directory, which is the form
                        ' GetFileURL and the local branch of Delete prepend HomeDirectory to.
                        objDNNArticleFileInfo.URL = CStr(Me.Settings("UploadFileDefaultPath")) & fielname
                        ' Runs after URL is set and before the record is added to the database
                        ' below.
                        SaveToS3(objDNNArticleFileInfo, Me.PortalID, PortalSettings.HomeDirectory, _ParentModule.UserId, _wrapper)
                    End If
                End If

                ' When TrackLinkClicks is true, the URL is registered with UrlController as file
                ' type "F" for this module; an empty setting means no tracking.
                If CStr(Me.Settings("TrackLinkClicks")) <> "" Then
                    If CBool(Me.Settings("TrackLinkClicks")) Then
                        Dim objUrls As New UrlController
                        objUrls.UpdateUrl(PortalID, objDNNArticleFileInfo.URL, "F", True, True, Me.ModuleID, False)
                    End If
                End If
            End If
            ' Set on every save, so the record always belongs to the article currently shown.
            objDNNArticleFileInfo.ArticleID = ItemID


            If Null.IsNull(EditID) Then
                objDNNArticleFileController.AddDNNArticleFile(objDNNArticleFileInfo)
            Else
                objDNNArticleFileController.UpdateDNNArticleFile(objDNNArticleFileInfo)
            End If

            ' Clears the form back to add mode, then rebinds so the new or changed record shows
            ' immediately.
            DoReset()
            BindData()
        Catch exc As Exception    'Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReset.Click
        DoReset()
    End Sub
    ''' <summary>
    ''' Returns the form to add mode: EditID is cleared, the fields are emptied and the picker
    ''' matching AllUserSelectFile is shown again. cmdReset stays visible in both modes.
    ''' </summary>
    Private Sub DoReset()
        EditID = Null.NullInteger
        txtTitle.Text = ""
        txtViewOrder.Text = ""
        InitRole("", chkViewRoles, PortalID)

        cmdReset.Visible = True
        cmdUpdate.Visible = False
        cmdAdd.Visible = True

        If AllUserSelectFile Then
            ' Only the URL picker can be cleared from the server; a browser file input does not
            ' keep its chosen file across a postback.
            ctlFile.Url = ""
            ctlFile.Visible = True
            FileCtl.Visible = False
        Else
            ctlFile.Visible = False
            FileCtl.Visible = True
        End If

        ' Hides the read-only URL text that the Edit command shows.
        lbURL.Visible = False

    End Sub
#End Region

    Private Sub lstFile_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles lstFile.ItemDataBound
    End Sub

End Class
