Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Settings

Namespace Security

    ''' <summary>A role given access to a category.</summary>
    <Serializable()> _
    Public Class CategoriesPermissionInfo

        Private _RoleID As Integer = -1
        Private _RoleName As String = ""
        Private _AllowAccess As Boolean = True

        Public Property RoleID() As Integer
            Get
                Return _RoleID
            End Get
            Set(ByVal value As Integer)
                _RoleID = value
            End Set
        End Property

        Public Property RoleName() As String
            Get
                Return _RoleName
            End Get
            Set(ByVal value As String)
                _RoleName = value
            End Set
        End Property

        Public Property AllowAccess() As Boolean
            Get
                Return _AllowAccess
            End Get
            Set(ByVal value As Boolean)
                _AllowAccess = value
            End Set
        End Property

    End Class

    ''' <summary>The roles of the categories, kept in the portal's workflow settings.</summary>
    Public Class CategoriesPermissionsController

        ''' <summary>
        ''' The whole WorkflowSettings of the portal is loaded, the list under categoryId is
        ''' replaced or added by the indexer, and all of it is saved back, so the other categories'
        ''' lists are written again as they were read.
        ''' </summary>
        Public Sub UpdateCategoriesPermissions(ByVal permissions As List(Of CategoriesPermissionInfo), ByVal categoryId As Integer)
            Dim settings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
            settings.CategoriesSettings.CategoriesPermissions(categoryId) = permissions
            SettingsController.SetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId, settings)
        End Sub

        ''' <summary>
        ''' Gives the list kept under categoryId, or a new empty list for a category with no entry,
        ''' so callers such as CategoriesPermissionGrid never get Nothing.
        ''' </summary>
        Public Function GetCategoriesPermissions(ByVal categoryId As Integer) As List(Of CategoriesPermissionInfo)
            Dim settings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
            Dim permissions As List(Of CategoriesPermissionInfo) = Nothing
            ' CategoriesPermissions is looked up with TryGetValue, so a missing category does not
            ' throw as the indexer would.
            If settings.CategoriesSettings.CategoriesPermissions.TryGetValue(categoryId, permissions) Then
                Return permissions
            End If
            Return New List(Of CategoriesPermissionInfo)
        End Function

    End Class

End Namespace
