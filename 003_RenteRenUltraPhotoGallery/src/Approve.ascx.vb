' Moderation screen for a photo gallery module that lists photos awaiting moderation in a paged
' DataList and lets the user approve or delete them, either one at a time through per-item image
' buttons or in bulk through checkboxes and the Approve and Reject buttons. Every action ends in
' BindData, which reloads the moderatable list, pages it with a PagedDataSource sized by
' cboPageSize and positioned by ucNumericPagination, and attaches a confirm prompt to each item's
' delete button. Page_Init hands the module configuration to the header before any loading
' happens.
Imports System.Web.UI.WebControls
Imports DotNetNuke.UI.Utilities


Public MustInherit Class Approve
	Inherits UPGControlBase
   
    Protected ctlHeader As Header
    Protected WithEvents ucNumericPagination As NumericPagination
    Protected WithEvents cboPageSize As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstPhotoList As System.Web.UI.WebControls.DataList
    Protected WithEvents btnApprove As System.Web.UI.WebControls.Button
    Protected WithEvents btnReject As System.Web.UI.WebControls.Button

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' resetPages is True whenever the list length or page size may have changed, so the pagination
    ''' control's page count is recomputed; a plain page change passes False.
    ''' </summary>
    Private Sub BindData(ByVal resetPages As Boolean)

        'bind list
        Dim list As ArrayList = PhotoController.ListModeratablePhoto(UserInfo, ModuleId, PortalId)

        ' Create a PagedDataSource - This does the Paging for us
        Dim objPds As New PagedDataSource

        ' Assign list to the DataSource of the PagedDataSource
        objPds.DataSource = list

        ' Set PageSize for Paging
        objPds.AllowPaging = True
        objPds.PageSize = Utility.SafeParse(cboPageSize.SelectedValue)

        ' Set Current Page from the pagination control
        If ucNumericPagination.CurrentPage < objPds.PageCount Then
            objPds.CurrentPageIndex = ucNumericPagination.CurrentPage
        End If

        ' Reset the number of pages in the pagination control
        If resetPages Then
            ucNumericPagination.Pages = objPds.PageCount
        End If

        lstPhotoList.DataSource = objPds
        lstPhotoList.DataBind()

        Dim iCount As Integer
        Dim imgBtnDelete As ImageButton
        'Attach the confirm dialog for each delete button
        With lstPhotoList
            ' The prompts are attached after DataBind because the items only exist then, and they
            ' must be reattached on every bind since the items are rebuilt.
            For iCount = 0 To .Items.Count - 1
                imgBtnDelete = CType(.Items(iCount).FindControl("imgDelete"), ImageButton)
                imgBtnDelete.Attributes.Add("onClick", "javascript:return confirm('" & DotNetNuke.Services.Localization.Localization.GetString("DeleteItem") & "');")
            Next
        End With

    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents optInfo As System.Web.UI.WebControls.RadioButtonList

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
        Me.ctlHeader.ID = "Header"
        Me.ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
    End Sub

#End Region

    ''' <summary>
    ''' One handler for the per-item image buttons; the photo ID is read from the button's ToolTip.
    ''' </summary>
    Protected Sub imgDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim oImgButton As ImageButton = CType(sender, ImageButton)

        Dim photoId As Integer = Integer.Parse(oImgButton.ToolTip)

        ' The ID must contain "approve" after its first character, case-insensitively:
        ' "imgApprove" gives index 3 and approves, while any other ID deletes.
        If oImgButton.ID.ToLower.IndexOf("approve") > 0 Then
            PhotoController.Approve(FileSystemControllerInstance, photoId)
        Else
            PhotoController.Delete(FileSystemControllerInstance, photoId)
        End If

        ' The list has changed, so the page count is recalculated.
        BindData(True)
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            If Not Page.IsPostBack Then
                btnApprove.Attributes.Add("onClick", "javascript:return confirm('" & Localize("ConfirmApprove") & "');")
                btnReject.Attributes.Add("onClick", "javascript:return confirm('" & Localize("ConfirmReject") & "');")
                BindData(True)
            End If

            ' The client script namespaces are registered on every request, postbacks included,
            ' but only for DHTML-capable browsers.
            If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn)
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
                ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
            End If

        Catch ex As Exception
            ' Load errors are passed to the module exception handler instead of propagating.
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub


    Private Sub ucNumericPagination_PageChanged(ByVal page As Integer) Handles ucNumericPagination.PageChanged
        BindData(False)
    End Sub

    Private Sub cboPageSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPageSize.SelectedIndexChanged
        BindData(True)
    End Sub

    ''' <summary>
    ''' One handler serves both buttons: a sender whose ID matches btnApprove approves, and any
    ''' other sender deletes. Each checked row takes its photo ID from the ToolTip of its delete
    ''' button.
    ''' </summary>
    Private Sub btnApprove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReject.Click, btnApprove.Click
        Dim chkSel As CheckBox
        Dim imgDelete As ImageButton

        Dim bApprove As Boolean

        If CType(sender, Button).ID = btnApprove.ID Then
            bApprove = True
        Else
            bApprove = False
        End If

        Dim selection As Integer = 0

        Dim i As Integer
        With lstPhotoList
            For i = 0 To .Items.Count - 1
                chkSel = CType(.Items(i).FindControl("chkSelection"), CheckBox)
                imgDelete = CType(.Items(i).FindControl("imgDelete"), ImageButton)
                If chkSel.Checked Then
                    Dim photoId As Integer = Utility.SafeParse(imgDelete.ToolTip)
                    If bApprove Then
                        PhotoController.Approve(FileSystemControllerInstance, photoId)
                    Else
                        PhotoController.Delete(FileSystemControllerInstance, photoId)
                    End If

                    selection += 1
                End If
            Next
        End With

        BindData(True)

    End Sub

#Region " Rendering procedure "


    ''' <summary>
    ''' Builds the thumbnail markup for a list item from the paths returned by FormatedFilePaths,
    ''' HTML-encoding every inserted value. MediaType 1 gets a link that opens imgsrc in a new
    ''' window and uses Src as alt text; all other types get a bare thumbnail with TnSrc as alt
    ''' text.
    ''' </summary>
    Public Function GetThumb(ByVal objPhotoInfo As PhotoInfo) As String
        Dim imgsrc As String = ""
        Dim thumbsrc As String = ""
        Dim tnsrc As String = ""
        FormatedFilePaths(objPhotoInfo, imgsrc, thumbsrc, tnsrc)

        Select Case objPhotoInfo.MediaType
            Case 1
                Return "<a target=""_blank"" href=""" & System.Web.HttpUtility.HtmlEncode(imgsrc) & """><img border="""" alt=""" & System.Web.HttpUtility.HtmlEncode(objPhotoInfo.Src) & """ src=""" & System.Web.HttpUtility.HtmlEncode(thumbsrc) & """></a>"
            Case Else
                Return "<img alt=""" & System.Web.HttpUtility.HtmlEncode(objPhotoInfo.TnSrc) & """ src=""" & System.Web.HttpUtility.HtmlEncode(thumbsrc) & """>"
        End Select
    End Function

    ''' <summary>
    ''' Resolves the owner's user ID to a display name within the current portal.
    ''' </summary>
    Public Function GetAlbumOwner(ByVal intUserId As Integer) As String
        Return Utility.GetUserName(intUserId, PortalId)
    End Function

#End Region

End Class
