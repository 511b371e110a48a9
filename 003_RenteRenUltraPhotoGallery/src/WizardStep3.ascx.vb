''' <summary>
''' Runs the third wizard page, where the editor chooses the image source: web upload, RSS
''' subscription or a server directory. The next button redirects to the edit page for that source.
''' On first load, the RSS option is disabled when the preferred presentation's provider does not
''' support subscriptions.
''' </summary>
Public MustInherit Class WizardStep3
    Inherits UPGControlBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents btnNextStep As System.Web.UI.WebControls.Button
    Protected WithEvents rbWebUpload As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblWebUpload As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents rbRssSubscription As System.Web.UI.WebControls.RadioButton
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents rbServerDirectory As System.Web.UI.WebControls.RadioButton
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub btnNextStep_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNextStep.Click

        ' The checks run in a fixed order, and only the first checked source is used for the
        ' redirect.
        If rbWebUpload.Checked Then
            Response.Redirect(EditUrl("Upload"))
        ElseIf rbRssSubscription.Checked Then
            Response.Redirect(EditUrl("AddRssAlbum"))
        ElseIf rbServerDirectory.Checked Then
            Response.Redirect(EditUrl("WizardStep4"))
        Else
            ' With no source checked, a localized client error is shown and the page stays on this
            ' step.
            RegisterClientError(Me.Localize("SelectSource"))
        End If

    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.IsEditable Then
            Me.btnNextStep.Enabled = False
        End If

        ' Drops the last five characters of the resource file path, so Localize uses the same
        ' resource path as the earlier steps.
        Me.LocalResourceFile = Me.LocalResourceFile.Substring(0, Me.LocalResourceFile.Length - 5)

        If Not Page.IsPostBack Then

            ' The support check runs only on first load. The disabled state is then kept across
            ' postbacks by the control's own state.
            If Not Me.GlbPreferedPresentation.ProviderInstance.SupportRssSubscription Then
                Me.rbRssSubscription.Enabled = False
            End If

        End If
    End Sub

End Class
