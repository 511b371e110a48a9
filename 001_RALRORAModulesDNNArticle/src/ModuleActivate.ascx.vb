' Activates the DNNArticle licence from a module control, in one of two ways: automatically, by
' sending an invoice number and the request host, or manually, by turning an activation code into
' a licence code the user copies. Two buttons switch which panel is visible. Both activation
' handlers pass the server's integer result to ShowInfo, which turns it into a single localized
' module message. Blank input goes down the same message path with a fixed code and no server
' call. Cancel leaves the control by redirecting to the current tab.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI


Partial Public Class ModuleActivate
    Inherits Entities.Modules.PortalModuleBase

#Region "Page_Load"

    ''' <summary>
    ''' Nothing happens on load, so panel visibility changes only through the two toggle handlers
    ''' and is kept across postbacks by view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub


#End Region

#Region "protected method"

    '自动激活
    Private Sub btnAutoActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoActivate.Click
        ' The invoice number goes to the licence server; an empty one is refused without asking.
        If txtInvoiceNumber.Text.Trim() = "" Then
            ' InvoiceNotFound is passed as a result code, so ShowInfo chooses its message exactly
            ' as if the server had returned it.
            ShowInfo(Global.RALRORA.Licensing.LicenseServer.InvoiceNotFound)
            Exit Sub
        End If
        ' The host of the current request goes with the invoice and the fixed product name, so the
        ' activation is tied to the address the page was reached through.
        ShowInfo(Global.RALRORA.Licensing.LicenseServer.Activate("DNNArticle", txtInvoiceNumber.Text.Trim(), Request.Url.Host))
    End Sub

    '手动激活
    Private Sub btnMadeLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMadeLicense.Click
        ' The activation code goes to the licence server, which answers with the licence code.
        If txtActivateCode.Text.Trim() = "" Then
            ' As with the invoice check, a fixed code stands in for a server result so the user
            ' still gets a localized message.
            ShowInfo(Global.RALRORA.Licensing.LicenseServer.CodeNotValid)
            Exit Sub
        End If
        Dim licenseCode As String = ""
        ShowInfo(Global.RALRORA.Licensing.LicenseServer.MakeLicense("DNNArticle", txtActivateCode.Text.Trim(), licenseCode))
        ' The textbox gets whatever MakeLicense leaves in licenseCode, even when the returned code
        ' signals failure.
        txtLicenseCode.Text = licenseCode
    End Sub

    ''' <summary>
    ''' Maps a result code to exactly one module message. Only 0 gives the green success text. Codes
    ''' 1, 4, 5, 6, 8, 9 and 10 each have their own error text, and any other value, for example 2,
    ''' falls through to the generic ActivateError text.
    ''' </summary>
    Private Sub ShowInfo(ByVal intResult As Integer)
        If intResult = 0 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("ActivateComplete", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.GreenSuccess)
        ElseIf intResult = 4 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("CodingError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        ElseIf intResult = 5 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("InternetTrafficError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        ElseIf intResult = 6 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("WriteFileError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        ElseIf intResult = 1 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("VersionError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        ElseIf intResult = 8 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("InvoiceIDError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        ElseIf intResult = 9 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("ActivateTimesError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        ElseIf intResult = 10 Then
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("ModuleNameError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        Else
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, Localization.GetString("ActivateError.Text", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        End If
    End Sub

    Private Sub btnAutoPage_Click(ByVal sender As [Object], ByVal e As System.EventArgs) Handles btnAutoPage.Click
        ' The auto and manual panels are shown one at a time; this handler and btnManualpage_Click
        ' set them in opposite states.
        panelAutoActivate.Visible = True
        panelManualActivate.Visible = False
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' NavigateURL with no arguments points back at the current tab, so the user leaves the
        ' activation view.
        Response.Redirect(NavigateURL())
    End Sub


    Private Sub btnManualpage_Click(ByVal sender As [Object], ByVal e As System.EventArgs) Handles btnManualpage.Click
        panelAutoActivate.Visible = False
        panelManualActivate.Visible = True
    End Sub

#End Region


End Class
