' Lets editors manage this module's tags in a GridView: list, add, rename inline and delete. After
' each change, BindData reloads the grid from TagController. A tag is deleted only when no
' published or unpublished article of the module uses it.
Imports DotNetNuke
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions

Public Class TagList
    Inherits Entities.Modules.PortalModuleBase

    Protected WithEvents gv As GridView
    Protected WithEvents txtTag As TextBox
    Protected WithEvents btAdd As Button
    Protected WithEvents cmdCancel As LinkButton
    Protected WithEvents lbError As Label

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A user who can't edit the module and isn't in the roles stored under
        ' ContentManagementRoles is redirected away. Passing True to Response.Redirect ends the
        ' request here.
        If IsEditable = False And PortalSecurity.IsInRoles(Me.ContentManagementRoles) = False Then
            Response.Redirect(Globals.NavigateURL(), True)
        End If
        ' The error label is hidden on every request and shown only when a delete is refused.
        Me.lbError.Visible = False

        ' The grid is bound once, on first load. On postbacks each event handler rebinds after its
        ' own change.
        If Me.Page.IsPostBack = False Then
            BindData()
        End If


    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(Globals.NavigateURL(), True)
        Catch exc As Exception    'Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    Private Sub BindData()
        Dim objTagController As New TagController
        Dim ls As List(Of TagInfo) = objTagController.GetTags(ModuleId)
        gv.DataSource = ls
        gv.DataBind()
    End Sub
    Protected Sub btAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btAdd.Click
        ' Blank or whitespace-only input is ignored. Otherwise the text is stored as typed,
        ' without trimming.
        If txtTag.Text <> "" AndAlso txtTag.Text.Trim() <> "" Then
            Dim objTagController As New TagController
            Dim objTagInfo As New TagInfo
            objTagInfo.ModuleID = ModuleId
            objTagInfo.Tag = txtTag.Text
            objTagController.Add(objTagInfo)
            BindData()
            txtTag.Text = ""
        End If
    End Sub
    Private Sub gv_RowCancelingEdit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles gv.RowCancelingEdit
        gv.EditIndex = -1
        BindData()
    End Sub
    Private Sub gv_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles gv.RowDeleting
        ' The row's first data key is taken as the tag ID.
        Dim iTagID As Integer = Integer.Parse(gv.DataKeys(e.RowIndex).Values(0).ToString())
        Dim objTagController As New TagController
        Dim objPulbishedList As List(Of DNNArticleInfo) = objTagController.GetArticlesByTag(ModuleId, iTagID, "VIEWORDER DESC", True)
        Dim objUnpulbishedList As List(Of DNNArticleInfo) = objTagController.GetArticlesByTag(ModuleId, iTagID, "VIEWORDER DESC", False)
        ' Both lists must be empty for the delete to go ahead. Otherwise the delete is cancelled
        ' and the error label is shown.
        If objPulbishedList.Count = 0 And objUnpulbishedList.Count = 0 Then
            objTagController.Delete(ModuleId, iTagID)
            BindData()
        Else
            Me.lbError.Visible = True
            e.Cancel = True
        End If

    End Sub
    Private Sub gv_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles gv.RowEditing
        gv.EditIndex = e.NewEditIndex
        BindData()
    End Sub
    Private Sub gv_RowUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles gv.RowUpdating
        Dim iTagID As Integer = Integer.Parse(gv.DataKeys(e.RowIndex).Values(0).ToString())
        ' The new text comes from the TextBox named "txt" in the row being edited. The stored tag
        ' is reloaded and only its Tag is changed before saving.
        Dim sTag As String = CType(gv.Rows(e.RowIndex).FindControl("txt"), TextBox).Text

        Dim objTagController As New TagController
        Dim objTagInfo As TagInfo = objTagController.GetTag(ModuleId, iTagID)
        objTagInfo.Tag = sTag
        objTagController.Update(objTagInfo)
        ' Setting EditIndex to -1 leaves edit mode before the rebind.
        gv.EditIndex = -1
        BindData()

    End Sub

    Private ReadOnly Property ContentManagementRoles() As String
        Get
            ' Returns an empty string when the setting is missing or empty, so IsInRoles receives
            ' "" rather than Nothing.
            If Me.Settings("ContentManagementRoles") IsNot Nothing AndAlso _
                CStr(Me.Settings("ContentManagementRoles")) <> "" Then
                Return CType(Me.Settings("ContentManagementRoles"), String)
            Else
                Return ""
            End If
        End Get
    End Property

End Class
