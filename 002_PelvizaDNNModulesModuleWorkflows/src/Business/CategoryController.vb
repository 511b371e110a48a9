Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Settings

Namespace Business

    ''' <summary>A category of the categories module.</summary>
    <Serializable()> _
    Public Class CategoryInfo

        Private _CategoryID As Integer = -1
        Private _Name As String = ""

        Public Property CategoryID() As Integer
            Get
                Return _CategoryID
            End Get
            Set(ByVal value As Integer)
                _CategoryID = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The categories of contents. They are the CategoryInfo items of the categories module that a
    ''' wrapper's settings name (or, when it names none, its workflow module's), read through that
    ''' module's flow.
    ''' </summary>
    Public Class CategoryController

        Private Shared ReadOnly _CategoriesModuleIds As New Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' The categories module of a module (as last set, else as its settings name it); with
        ''' inherit, a module that names none takes its workflow module's.
        ''' </summary>
        Public Shared Property CategoriesModuleIdByModuleId(ByVal moduleId As Integer, ByVal inherit As Boolean) As Integer
            Get
                If _CategoriesModuleIds.ContainsKey(moduleId) Then
                    Return _CategoriesModuleIds(moduleId)
                End If
                Dim settings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleId)
                Dim result As Integer = settings.CategoriesModuleId
                If result = -1 AndAlso inherit AndAlso settings.WorkflowModuleId <> -1 AndAlso settings.WorkflowModuleId <> moduleId Then
                    result = CategoriesModuleIdByModuleId(settings.WorkflowModuleId, False)
                End If
                Return result
            End Get
            Set(ByVal value As Integer)
                _CategoriesModuleIds(moduleId) = value
            End Set
        End Property

        ''' <summary>All the categories of a categories module, by id.</summary>
        Public Shared Function GetAvailableCategoriesFromCategoryModuleId(ByVal categoriesModuleId As Integer) As Dictionary(Of Integer, CategoryInfo)
            Dim result As New Dictionary(Of Integer, CategoryInfo)
            If categoriesModuleId = -1 Then
                Return result
            End If
            Dim flow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(categoriesModuleId)
            Dim controller As IModuleController = If(flow Is Nothing, Nothing, flow.GetModuleController(GetType(CategoryInfo)))
            If controller Is Nothing Then
                Return result
            End If
            For Each item As Object In controller.GetItems(categoriesModuleId)
                Dim category As CategoryInfo = TryCast(item, CategoryInfo)
                If category Is Nothing AndAlso flow.GetConverterProvider IsNot Nothing Then
                    category = CType(flow.GetConverterProvider.GetConverter(item.GetType, GetType(CategoryInfo)).ConvertTo(item, GetType(CategoryInfo)), CategoryInfo)
                End If
                If category IsNot Nothing Then
                    result(category.CategoryID) = category
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' The categories a module's contents may take; with checkPermissions, only those open to one
        ''' of the current user's roles (a category no role is given to is open to all).
        ''' </summary>
        Public Shared Function GetAvailableCategories(ByVal moduleId As Integer, ByVal checkPermissions As Boolean) As Dictionary(Of Integer, CategoryInfo)
            Dim categories As Dictionary(Of Integer, CategoryInfo) = GetAvailableCategoriesFromCategoryModuleId(CategoriesModuleIdByModuleId(moduleId, True))
            If Not checkPermissions Then
                Return categories
            End If
            Dim workflowSettings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
            Dim user As DotNetNuke.Entities.Users.UserInfo = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo()
            Dim result As New Dictionary(Of Integer, CategoryInfo)
            For Each category As CategoryInfo In categories.Values
                Dim permissions As List(Of CategoriesPermissionInfo) = Nothing
                If Not workflowSettings.CategoriesSettings.CategoriesPermissions.TryGetValue(category.CategoryID, permissions) OrElse permissions.Count = 0 Then
                    result.Add(category.CategoryID, category)
                ElseIf user.IsSuperUser OrElse permissions.Exists(Function(p) p.AllowAccess AndAlso user.IsInRole(p.RoleName)) Then
                    result.Add(category.CategoryID, category)
                End If
            Next
            Return result
        End Function

        ''' <summary>The categories of a content, in the order of its CategoryIds.</summary>
        Public Shared Function GetCategories(ByVal content As ContentInfo) As List(Of CategoryInfo)
            Dim result As New List(Of CategoryInfo)
            If content Is Nothing Then
                Return result
            End If
            Dim categories As Dictionary(Of Integer, CategoryInfo) = GetAvailableCategoriesFromCategoryModuleId(CategoriesModuleIdByModuleId(content.ModuleID, True))
            For Each id As Integer In content.CategoryIds
                If categories.ContainsKey(id) Then
                    result.Add(categories(id))
                End If
            Next
            Return result
        End Function

    End Class

End Namespace
