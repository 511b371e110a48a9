Imports System.Web.UI.WebControls

Public MustInherit Class PurchasedItemsSettings
    Inherits UPGControlBase
    Protected WithEvents optInfo As RadioButtonList

#Region " Web Form Designer Generated Code "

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
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Only on first load, so a postback keeps the values the user edited instead of
            ' overwriting them with stored settings before btnUpdate_Click reads them.
            If Not Page.IsPostBack Then
                ' Load Config values
                '###CommonSettings###
                MakeSelection(cboPageSize, CType(Config.GetSetting(UPGSettingKey_Str.PageSize), String))
                txtInvoicePrefix.Text = CType(Config.GetSetting(UPGSettingKey_Str.InvoicePrefix), String)
                '###End_CommonSettings###
            End If
        Catch exc As Exception
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try
            ' Nothing is saved while any validator on the page reports a failure.
            If Not Page.IsValid Then Return
            ' For a DropDownList, Text is the selected item's value, so the page size is
            ' stored as text.
            Config.UpdateSetting(Me.SettingsInfo, UPGSettingKey_Str.PageSize, cboPageSize.Text)
            Config.UpdateSetting(Me.SettingsInfo, UPGSettingKey_Str.InvoicePrefix, txtInvoicePrefix.Text)
            ' Reached only after both settings are written.
            SimpleReturn()
        Catch exc As Exception
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            SimpleReturn()
        Catch exc As Exception
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

End Class
