Imports DotNetNuke.Services.Exceptions

Namespace UI.Controls

Partial Public Class FilteringSettings
    Inherits ContentModuleBase

    ''' <summary>
    ''' On first access the portal's filtering settings are copied into ViewState. Later reads and
    ''' postbacks return that stored object, so edits survive round trips until the page is left.
    ''' </summary>
    Public ReadOnly Property EditFiltering() As ModuleWorkflows.Settings.FilteringSettings
        Get
            If ViewState("FilteringSettings") Is Nothing Then
                Dim hostSettings As ModuleWorkflows.Settings.WorkflowSettings = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of ModuleWorkflows.Settings.WorkflowSettings)(Pelviza.DNN.Settings.SettingsScope.PortalSettings, Pelviza.DNN.Services.NukeHelper.PortalId)

                ViewState("FilteringSettings") = hostSettings.FilteringSettings
            End If
            Return CType(ViewState("FilteringSettings"), ModuleWorkflows.Settings.FilteringSettings)
        End Get
    End Property

    ''' <summary>
    ''' The editor is bound on every load, postbacks included, and always to the ViewState copy from
    ''' EditFiltering.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.peFiltering.LocalResourceFile = SharedResourceFile
        Me.peFiltering.DataSource = Me.EditFiltering
        Me.peFiltering.DataBind()

    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        ' Stored portal settings are reloaded fresh, so only the FilteringSettings part is
        ' replaced and the other workflow settings keep their saved values.
        Dim hostSettings As ModuleWorkflows.Settings.WorkflowSettings = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of ModuleWorkflows.Settings.WorkflowSettings)(Pelviza.DNN.Settings.SettingsScope.PortalSettings, Pelviza.DNN.Services.NukeHelper.PortalId)
        hostSettings.FilteringSettings = CType(Me.peFiltering.DataSource, ModuleWorkflows.Settings.FilteringSettings)

        Pelviza.DNN.Settings.SettingsController.SetModuleSettings(Of ModuleWorkflows.Settings.WorkflowSettings)(Pelviza.DNN.Settings.SettingsScope.PortalSettings, Me.PortalId, hostSettings)

        DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, DotNetNuke.Services.Localization.Localization.GetString("CONFIG_Updated.Text"), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.GreenSuccess)

    End Sub

    ''' <summary>
    ''' Redirecting to the edit URL drops the ViewState copy. EditFiltering then rereads the stored
    ''' settings, and unsaved edits are lost.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Response.Redirect(Me.EditUrl())
    End Sub
End Class
End Namespace
