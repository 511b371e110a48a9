' Base class for workflow module controls. It loads portal-scoped WorkflowSettings lazily and
' keeps a per-instance table of which workflow actions the user may perform. It also keeps one
' token replacer in HttpContext.Items so every module in a request shares it. On Init,
' CheckInstall runs; while the permission flag is unset, it resets permissions, registers the page
' workflow skin object and redirects. The permission table is filled in full by
' SetUpWorkFlowPermissions the first time a missing action is requested.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.UI.Controls
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security.Permissions
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Services.Filtering
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Localization
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports System
Imports MonitorAction = Pelviza.DNN.Modules.ModuleWorkflows.Business.MonitorAction
Imports System.Web.UI.WebControls
Imports System.Web.Caching
Imports DotNetNuke
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services


Namespace UI.Controls
 
    Public Class WorkflowModuleBase
        Inherits PelvizaPortalModuleBase
                
#Region "Member Fields"


        Protected _WorkflowSettings As WorkflowSettings
        ''' <summary>
        ''' Keys are WorkFlowPermission values and values are booleans, filled by
        ''' SetUpWorkFlowPermissions or by the CanPerformAction setter.
        ''' </summary>
        Private _CanPerformAction As New Hashtable

#End Region

#Region "Public Properties"

        <Browsable(False)> _
       <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property WorkflowSettings() As WorkflowSettings
            Get
                ' Loaded from portal scope on first access and then reused for the life of this
                ' control instance.
                If _WorkflowSettings Is Nothing Then
                    _WorkflowSettings = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
                End If
                Return _WorkflowSettings
            End Get
            Set(ByVal value As WorkflowSettings)
                _WorkflowSettings = value
            End Set
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Default Property CanPerformAction(ByVal action As WorkFlowPermission) As Boolean
            Get
                ' A missing key triggers a full setup that rewrites every entry. If only one
                ' action was set through the setter, reading a different action later resets the
                ' set one to its computed default.
                If Not _CanPerformAction.ContainsKey(action) Then
                    SetUpWorkFlowPermissions()
                End If
                Return CBool(_CanPerformAction.Item(action))
            End Get
            Set(ByVal value As Boolean)
                _CanPerformAction.Item(action) = value
            End Set
        End Property

        ''' <summary>
        ''' Items lives for one HTTP request, so all workflow modules on a page share a single
        ''' replacer.
        ''' </summary>
        Private Const ATR_CONTEXT_KEY As String = "PelvizaATR"

        Public Property AdvancedTokenReplace() As AdvancedTokenReplace
            Get
                Dim _AdvancedTokenReplace As AdvancedTokenReplace

                ' The first module in a request creates the replacer with its own configuration
                ' and loads tokens from its filtering token source. Later modules reuse that
                ' replacer and only point it at their own module through SetModule.
                If Not Me.Context.Items.Contains(ATR_CONTEXT_KEY) Then
                    _AdvancedTokenReplace = New AdvancedTokenReplace(ModuleConfiguration, Me.SharedResourceFile)
                    WorkflowSettings.FilteringSettings.TokenSource.SetTokens(_AdvancedTokenReplace)
                    Me.Context.Items(ATR_CONTEXT_KEY) = _AdvancedTokenReplace
                Else
                    _AdvancedTokenReplace = DirectCast(Me.Context.Items(ATR_CONTEXT_KEY), AdvancedTokenReplace)
                    _AdvancedTokenReplace.SetModule(Me.ModuleConfiguration)
                End If
                Return _AdvancedTokenReplace
            End Get
            Set(ByVal value As AdvancedTokenReplace)
                ' Replaces the shared replacer for the rest of the current request.
                Me.Context.Items(ATR_CONTEXT_KEY) = value
            End Set
        End Property

#End Region

        Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
            CheckInstall()
        End Sub

        ''' <summary>
        ''' Starts with every action allowed and then removes rights for non-admins. Submit is
        ''' checked only when Approve is missing, so approve rights imply submit rights. For
        ''' example, an editor with Submit but not Approve ends with Aprove False and Submit and
        ''' Edit True.
        ''' </summary>
        Protected Overridable Sub SetUpWorkFlowPermissions()
            For Each ActionName As String In System.Enum.GetNames(GetType(WorkFlowPermission))
                _CanPerformAction(System.Enum.Parse(GetType(WorkFlowPermission), ActionName)) = True
            Next
            If Not IsAdmin Then
                If Not Me.HasModulePermission(WorkFlowPermissions.PermissionKey(WorkFlowPermission.Aprove)) Then
                    _CanPerformAction(WorkFlowPermission.Aprove) = False
                    If Not Me.HasModulePermission(WorkFlowPermissions.PermissionKey(WorkFlowPermission.Submit)) Then
                        _CanPerformAction(WorkFlowPermission.Submit) = False
                    End If
                End If
                If Not Me.IsEditable Then
                    _CanPerformAction(WorkFlowPermission.Edit) = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Response.Redirect ends the request, so after the permission reset the page reloads at
        ''' the current tab's default URL instead of finishing this load.
        ''' </summary>
        Protected Overrides Sub CheckInstall()
            If Not WorkFlowPermissions.IsPermissionFlagSet Then
                Dim objModules As New ModuleController
                WorkFlowPermissions.ResetPermissions()
                AddPageSkinObject()
                Response.Redirect(DotNetNuke.Common.Globals.NavigateURL())
            End If

        End Sub

        ''' <summary>
        ''' Registers the page workflow skin object under key PAGEWORKFLOW with ModuleDefID -1. The
        ''' lookup by key and source prevents duplicate registrations on repeated install runs.
        ''' </summary>
        Private Sub AddPageSkinObject()
            Const controlKey As String = "PAGEWORKFLOW"
            Dim objModuleControlInfo As New DotNetNuke.Entities.Modules.ModuleControlInfo()
            objModuleControlInfo.ControlKey = controlKey
            objModuleControlInfo.ControlTitle = "SKIN"
            objModuleControlInfo.ControlType = DotNetNuke.Security.SecurityAccessLevel.SkinObject
            objModuleControlInfo.ControlSrc = "DesktopModules/Pelviza.ModuleWorkflows/PageWorkFlow.ascx"
            objModuleControlInfo.ModuleDefID = -1
            'Check if control already exists
            If DotNetNuke.Entities.Modules.ModuleControlController.GetModuleControlByKeyAndSrc(-1, controlKey, "DesktopModules/Pelviza.ModuleWorkflows/PageWorkFlow.ascx") Is Nothing Then
                DotNetNuke.Entities.Modules.ModuleControlController.AddModuleControl(objModuleControlInfo)
            End If
        End Sub

    End Class
End Namespace
