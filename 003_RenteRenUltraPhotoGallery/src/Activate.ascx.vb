Imports System
Imports System.Web.Mail
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke
Imports DotNetNuke.Security

''' -----------------------------------------------------------------------------
''' <summary>
''' Activate License Management
''' </summary>
''' <remarks>
''' </remarks>
Partial Public MustInherit Class Activate
    Inherits RenteRen.UltraPhotoGallery.GlbControlBase

#Region " Windows Form Designer generated code "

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
            If Page.IsPostBack = False Then
                ' The localized prompt carries a "[SKU]" token, which is replaced with the product
                ' code used in every licence call here.
                Dim xMsg As String = Localize("EnterSerialNo")

                xMsg = xMsg.Replace("[SKU]", "UMG")

                lblEnterSerialNo.Text = xMsg

                ' There are three outcomes. Activated(4) shows an "already activated" alert. Plain
                ' Activated shows the upgrade alert. Otherwise the copy is unactivated and the
                ' form is left usable.
                Dim sts As RenteRen.License2.ActivationStatus = RenteRen.License2.License.GetActivationStatus("UMG")

                If sts.Activated(4) Then
                    RegisterClientError("This product is already activated.")
                Else
                    If sts.Activated Then
                        RegisterClientError("This product was activated with a prior major version, but you should visit below link to upgrade your license to UMG 7, then activate it again.\n\nhttp://www.vendor.example/tabid/203/Default.aspx")
                    Else
                        ' Both conditions are evaluated because of the non-short-circuit And. The
                        ' button is disabled only for a user who can neither edit the module nor
                        ' is a super user, and only in the unactivated branch.
                        If Not IsEditable And Not UserInfo.IsSuperUser Then
                            cmdUpdate.Enabled = False
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        ' Surrounding spaces are trimmed, so a key of only whitespace counts as empty.
        Dim key As String = txtSerialNo.Text.Trim()

        ' An empty key returns silently, with no message shown.
        If key = "" Then
            Return
        End If

        Dim xMsg As String = ""

        Dim sDetail As String = ""

        ' sDetail is read back after the call. Any non-empty text it holds is appended to the
        ' result message on a new line.
        Dim aOK As Boolean = RenteRen.License2.License.Activate("UMG", "", key, sDetail)

        If aOK Then
            ' The success text still asks for write access on /bin, because activation may need to
            ' store data there.
            xMsg = "Successfully activated this product!<p> If you are still required to activate this product, please ensure Network_Service account has WRITE permission on your /bin folder."
        Else
            xMsg = "Failed to activate this product!"
        End If

        ' Detail text is appended on both success and failure, e.g. "Failed to activate this
        ' product!<br>" followed by the detail.
        If sDetail <> "" Then
            xMsg &= "<br>" & sDetail
        End If

        lblMessage.Text = xMsg
    End Sub

    Private Sub cmdManual_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdManual.Click
        ' The activation code is placed in a text input that selects its whole content on click,
        ' so it can be copied for manual activation.
        Dim s As String = "<table class='SubSection'><tr><td class='SubSubHead'>Manual Activation Url:</td><td class='Normal'>http://www.vendor.example/desktopmodules/activation/manualactivate.aspx</td></tr><tr><td class='SubSubHead'>Activation Code:</td><td><input type='text' size='60' class='NormalTextBox' onclick='this.select();' value='" & RenteRen.License2.License.GetActivationCode("UMG") & "'></td></tr></table>"

        ' This replaces any earlier message in the label and forces it visible.
        lblMessage.Text = s
        lblMessage.Visible = True
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' NavigateURL() with no arguments returns to the current page's default view, leaving the
        ' activation control.
        Response.Redirect(NavigateURL())
    End Sub

End Class
