Imports DotNetNuke
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization

Public Class Popup
    Inherits AspxPageBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents pnlContainer As System.Web.UI.WebControls.Panel

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Properties "
    Public ReadOnly Property WindowTitle() As String
        Get
            If Request.QueryString("Title") <> "" Then
                Return Request.QueryString("Title")
            Else
                Return "Ultra Media Gallery"
            End If
        End Get
    End Property
#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intTabID As Integer = Utility.SafeParse(Request.QueryString("TabId"))
        Dim intModuleID As Integer = Utility.SafeParse(Request.QueryString("ModuleId"))
        Dim ctl As UltraPhotoGallery = CType(LoadControl("UltraPhotoGallery.ascx"), UltraPhotoGallery)
        ctl.ModuleConfiguration = (New Entities.Modules.ModuleController).GetModule(intModuleID, intTabID)
        ctl.LocalResourceFile = ResolveUrl("App_LocalResources/UltraPhotoGallery")

        pnlContainer.Controls.Add(ctl)
    End Sub
#End Region

End Class
