' Defines the contracts a workflow uses to reach its content. IModuleController exposes untyped
' item operations scoped by module id, together with control keys, query strings, display
' properties, a settings scope and a cache key. IModuleController(Of T) layers typed counterparts
' over it. IModuleFlow lists the content types, tells the main item type and the source type for a
' destination type, returns the controller for a type, and supplies a converter provider.
Imports Pelviza.DNN.Settings

Namespace Providers


    Public Interface IModuleController
        Function GetControlKey() As String
        Function GetQueryString() As String
        Function GetEditControlKey() As String
        Function GetEditQueryString() As String
        Function GetItems(ByVal moduleId As Integer) As List(Of Object)
        ''' <summary>
        ''' pKey is a ParamArray, so callers pass the parts of an item's key as separate arguments
        ''' after the module id.
        ''' </summary>
        Function GetItem(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As Object
        Function AddItem(ByVal moduleId As Integer, ByVal item As Object) As Integer
        Sub DeleteItem(ByVal item As Object)
        Sub UpdateItem(ByVal item As Object)
        Function GetDisplayProperties() As List(Of String)
        Function GetItemsCountG(ByVal moduleID As Integer) As Integer
        Function GetItemIdFromVersionId(ByVal VersionId As Integer) As Integer
        Function GetLastItemG(ByVal moduleID As Integer) As Integer
        Sub AddComment(ByVal commentaire As Object)
        Function GetScope() As SettingsScope
        Function GetCacheKey() As String
    End Interface

    ''' <summary>
    ''' Implementations of the typed interface must also implement every untyped member inherited
    ''' from IModuleController.
    ''' </summary>
    Public Interface IModuleController(Of T)
        Inherits IModuleController
        Function GetItemsG(ByVal moduleId As Integer) As List(Of T)
        Function GetItemG(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As T
        Function AddItemG(ByVal moduleId As Integer, ByVal item As T) As Integer
        Sub DeleteItemG(ByVal item As T)
        Sub UpdateItemG(ByVal item As T)
    End Interface

    Public Interface IModuleFlow
        Function GetContentTypes() As List(Of Type)
        Function HasGenericController(Of T)() As Boolean
        Function GetMainItemType() As Type
        Function GetSourceItemType(destinationType As Type) As Type
        Function GetModuleController(ByVal objType As Type) As IModuleController
        Function GetModuleController(Of T)() As IModuleController(Of T)
        Function GetConverterProvider() As IConverterProvider
        Function HasItems() As Boolean
    End Interface


End Namespace
