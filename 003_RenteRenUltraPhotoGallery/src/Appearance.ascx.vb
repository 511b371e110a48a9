Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI

Imports RenteRen.UltraPhotoGallery.Utilities

Partial Public MustInherit Class Appearance
    Inherits UPGControlBase

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Try
            ' The settings screen is the control named by the user's preferred presentation,
            ' loaded as "<name>.ascx".
            Dim pres As String = PreferedPresentation(UserId).GallerySettingCtl
            Dim gal As UPGControlBase = LoadControl(pres & ".ascx")
            gal.ID = pres
            ' Passes this module's configuration so the loaded screen works on the same module.
            gal.ModuleConfiguration = ModuleConfiguration
            Me.Controls.Add(gal)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()

        ' Set in Init so the header has its ID and configuration before any Load handler runs.
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration


    End Sub

#Region " Web Form Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region

End Class
