' Base class for child controls inside a workflow module. Permission checks go to the parent
' control, which must be a WorkflowModuleBase. Wrapper settings are loaded from module scope and
' workflow settings from portal scope, each once per instance. The visibility, fallback and
' workflow-display flags come from a ContentModuleBase parent, with fixed defaults for any other
' parent.
Imports System.Web.Caching
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Users
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.UI.Controls
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Services.Filtering

Namespace UI.Controls
    Public Class WorkflowUserControlBase
        Inherits PelvizaUserControlBase

        Private _WorkflowSettings As WorkflowSettings = Nothing
        Private _WrapperSettings As WrapperSettings = Nothing


#Region "Public Properties"

        ''' <summary>
        ''' DirectCast throws if Parent is not a WorkflowModuleBase. Reads and writes both go to the
        ''' parent's cached permission table, so changes are visible to the parent and its other
        ''' children.
        ''' </summary>
        Public Default Property CanPerformAction(ByVal action As WorkFlowPermission) As Boolean
            Get
                Return DirectCast(Parent, WorkflowModuleBase).CanPerformAction(action)
            End Get
            Set(ByVal value As Boolean)
                DirectCast(Parent, WorkflowModuleBase).CanPerformAction(action) = value
            End Set
        End Property

        Public Property WrapperSettings() As WrapperSettings
            Get
                ' Stays Nothing when there is no ParentModuleBase. Otherwise it is built once from
                ' this control's ModuleId and the parent's Settings collection.
                If _WrapperSettings Is Nothing And ParentModuleBase IsNot Nothing Then
                    _WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, ModuleId, ParentModuleBase.Settings, True, New String() {})
                End If
                Return _WrapperSettings
            End Get
            Set(ByVal value As WrapperSettings)
                _WrapperSettings = value
            End Set
        End Property

        Public Property WorkflowSettings() As WorkflowSettings
            Get
                If _WorkflowSettings Is Nothing Then
                    ' Loaded from the settings of the portal identified by NukeHelper.PortalId.
                    _WorkflowSettings = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
                End If
                Return _WorkflowSettings
            End Get
            Set(ByVal value As WorkflowSettings)
                _WorkflowSettings = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True outside a ContentModuleBase.
        ''' </summary>
        Public ReadOnly Property IsVisible() As Boolean
            Get
                If TypeOf Me.Parent Is ContentModuleBase Then
                    Return DirectCast(Parent, ContentModuleBase).IsVisible
                Else
                    Return True
                End If
            End Get
        End Property
        ''' <summary>
        ''' Defaults to False outside a ContentModuleBase.
        ''' </summary>
        Public ReadOnly Property IsFallBack() As Boolean
            Get
                If TypeOf Me.Parent Is ContentModuleBase Then
                    Return DirectCast(Parent, ContentModuleBase).IsFallBack
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Defaults to True outside a ContentModuleBase.
        ''' </summary>
        Public ReadOnly Property DisplayWorkflow() As Boolean
            Get
                If TypeOf Me.Parent Is ContentModuleBase Then
                    Return DirectCast(Parent, ContentModuleBase).DisplayWorkflow
                Else
                    Return True
                End If
            End Get
        End Property

#End Region

    End Class
End Namespace
