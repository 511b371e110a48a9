Imports RenteRen.UltraPhotoGallery.Components

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

''' <summary>
''' Settings page for the comment control. It edits the AllowComments, CommentPageSize and
''' Notification values that Response reads through the same module-setting indexer.
''' </summary>
MustInherit Public Class ResponseSettings

    Inherits GlbControlBase

    Protected cboAllowComments As System.Web.UI.WebControls.DropDownList
    Protected cboPageSize As System.Web.UI.WebControls.DropDownList

    Protected txtNotification As System.Web.UI.WebControls.TextBox

    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button

    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents optInfo As System.Web.UI.WebControls.RadioButtonList

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#Region " Event "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            If Not Page.IsPostBack Then
                ' The drop-downs are preselected from the stored settings on the first load only,
                ' so a postback keeps the user's choices. The AllowComments list is localized
                ' after its value has been selected.
                MakeSelection(cboAllowComments, Me("AllowComments"))
                MakeSelection(cboPageSize, Me("CommentPageSize"))
                txtNotification.Text = Me("Notification")
                LocalizeDropDownList(cboAllowComments)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try
            If Not Page.IsValid Then Exit Sub

            ' Saves the selected values as given. The page size "0" disables paging, and
            ' Notification is a comma-separated list of extra addresses that Response appends to
            ' each comment mail.
            Me("AllowComments") = cboAllowComments.SelectedValue
            Me("CommentPageSize") = cboPageSize.SelectedValue
            Me("Notification") = txtNotification.Text

            ' Returns to the module's page once the settings are saved. If validation fails, the
            ' method exits earlier and nothing is stored.
            Response.Redirect(NavigateURL)

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Leaves without saving anything. The True argument ends the current response right
            ' away.
            Response.Redirect(NavigateURL(), True)

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

#End Region

End Class
