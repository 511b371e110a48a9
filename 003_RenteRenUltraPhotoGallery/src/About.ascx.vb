Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.FileSystem
Imports System.Web
Imports System

''' -----------------------------------------------------------------------------
''' <summary>
''' About control
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Partial Public MustInherit Class About
    Inherits UPGControlBase

#Region " Windows Form Designer generated code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs during Init so the header control has its fixed ID and the module's configuration
    ''' before the Load phase reaches it.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The licence text is built only on the first request, not on postbacks.
            If Page.IsPostBack = False Then
                Dim sVer As String = "Ultra Media Gallery " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(3) & " "

                Dim sts As RenteRen.License2.ActivationStatus = RenteRen.License2.License.GetActivationStatus("UMG")

                ' An empty edition adds nothing. A value such as "Pro" yields "... 7.1.2 Pro
                ' Edition".
                If sts.Edition <> "" Then sVer &= sts.Edition & " Edition"

                ' Activated(4) is tested before plain Activated. The upgrade message below only
                ' appears when Activated is true but Activated(4) is false.
                If sts.Activated(4) Then
                    sVer &= "<p>Licensed copy"

                    If sts.License_owner <> "" Then
                        ' Only the owner is lowercased before it is compared with the portal's
                        ' HTTP alias. When they differ, a notice naming the owner is appended.
                        If sts.License_owner.ToLower <> Me.PortalSettings.PortalAlias.HTTPAlias Then
                            sVer &= ",this website must be owned by same one as " & sts.License_owner
                        End If
                    End If

                    sVer &= "<p>Validated since " & sts.Valid_since.ToLongDateString

                    lnkActivate.Text = Localize("Reactivate")

                    ' Returning false from the confirm dialog cancels the link's navigation, so
                    ' reactivation only proceeds after the user agrees.
                    lnkActivate.Attributes.Add("onclick", "return window.confirm('" & Localize("ConfirmReactivation") & "')")
                Else
                    If sts.Activated Then
                        sVer &= "<p>Licensed copy, but need <a href='http://www.vendor.example/tabid/203/Default.aspx' target='blank'>upgrade license</a> and reactivate"
                    Else
                        sVer &= "<br>unactivated copy"

                        ' The localhost note is added only when the copy is unactivated and the
                        ' request's SERVER_NAME is "localhost", in any letter case.
                        If Request.ServerVariables("SERVER_NAME").ToLower = "localhost" Then
                            sVer &= ", localhost mode"
                        End If
                    End If

                    lnkActivate.Text = Localize("Activate")
                End If

                ' The link always points to the Activate control, whichever text it was given
                ' above.
                lnkActivate.NavigateUrl = EditUrl("Activate")

                lblCopyright.Text = sVer
                lblCopyright.Visible = True
            End If

        Catch exc As Exception    'Module failed to load
            ' Any failure while building the text is passed to the DotNetNuke module-load
            ' exception handler instead of breaking the page.
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

End Class
