Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RenteRen.UltraPhotoGallery.Base

Public MustInherit Class MacStyleAppearance
    Inherits FlashGallerySettingBase

    Protected Overrides Sub LoadCurrentSettingsFromXml()
        MyBase.LoadCurrentSettingsFromXml()
        Me.useIPhoneFrame.Checked = Me.Item("useIPhoneFrame") = "True"
    End Sub
    Protected Overrides Sub SaveCurrentSettingsToXml()
        MyBase.SaveCurrentSettingsToXml()
        Me.Item("useIPhoneFrame") = Me.useIPhoneFrame.Checked.ToString
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

End Class
