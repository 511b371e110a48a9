' Base class for a module's workflow description around its main item type T. It says which
' controller serves which item type, which content types the module carries, and how values
' convert between T and other types. Conversions go through the converter provider that the
' subclass returns. The generic controller lookup returns the typed controller when T1 is T, and
' otherwise falls back to the Type-based lookup. In this base class that lookup gives Nothing for
' any other type unless a subclass overrides it.
Imports Pelviza.Collections
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports System.Xml.Serialization
Imports DotNetNuke
Imports DotNetNuke.Entities.Portals
Imports Pelviza.Services
Imports System.Web

Imports DotNetNuke.Common.Utilities
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Services


Namespace Business


Public MustInherit Class ModuleFLow(Of T)
    Implements Pelviza.DNN.Modules.ModuleWorkflows.Providers.IModuleFlow


    Public MustOverride Function GetConverterProvider() As Pelviza.DNN.Modules.ModuleWorkflows.Providers.IConverterProvider Implements Pelviza.DNN.Modules.ModuleWorkflows.Providers.IModuleFlow.GetConverterProvider


    Public MustOverride Function HasItems() As Boolean Implements Providers.IModuleFlow.HasItems


    Public MustOverride Function GetModuleController() As Providers.IModuleController(Of T)

    Public Function GetModuleController(Of T1)() As Providers.IModuleController(Of T1) Implements Providers.IModuleFlow.GetModuleController
        ' When T1 is T, the typed controller is returned directly, so the cast always succeeds.
        If GetType(T1) Is GetType(T) Then
            Return CType(GetModuleController(), Providers.IModuleController(Of T1))
        End If
        ' For other types, the cast works only if the controller returned for T1 implements
        ' IModuleController(Of T1). A Nothing result stays Nothing.
        Return CType(GetModuleController(GetType(T1)), Providers.IModuleController(Of T1))

    End Function

    Public Overridable Function GetAdditionalContentTypes() As List(Of System.Type)
        Return New List(Of Type)
    End Function

    Public Function GetMainItemType() As System.Type Implements Providers.IModuleFlow.GetMainItemType
        Return GetType(T)
    End Function

    Public Overridable Function HasGenericController(Of T1)() As Boolean Implements Providers.IModuleFlow.HasGenericController
        Return GetType(T1) Is GetType(T)
    End Function

    ''' <summary>
    ''' Subclasses that carry additional content types override this to return their controllers.
    ''' </summary>
    Public Overridable Function GetModuleController(ByVal objType As System.Type) As Providers.IModuleController Implements Providers.IModuleFlow.GetModuleController
        If objType Is GetType(T) Then
            Return GetModuleController()
        End If
        Return Nothing
    End Function

    Public Function ConvertFrom(Of T1)(ByVal value As T1) As T
        ' Asks the provider for a converter from T1 to T and casts its result back to T.
        Return CType(GetConverterProvider.GetConverter(GetType(T1), GetType(T)).ConvertTo(value, GetType(T)), T)
    End Function

    Public Function ConvertTo(Of T1)(ByVal value As T) As T1
        Return CType(GetConverterProvider.GetConverter(GetType(T), GetType(T1)).ConvertTo(value, GetType(T1)), T1)
    End Function

    Public Function ConvertTo(Of T1)(ByVal value As Object) As T1
        ' Chooses the converter from the runtime type of value, so value must not be Nothing, or
        ' GetType throws.
        Return CType(GetConverterProvider.GetConverter(value.GetType, GetType(T1)).ConvertTo(value, GetType(T1)), T1)
    End Function
    ''' <summary>
    ''' The delegate binds to the T-typed ConvertTo overload, for example for List(Of T).ConvertAll.
    ''' </summary>
    Public Function GetProjector(Of T1)() As Converter(Of T, T1)
        Return AddressOf ConvertTo(Of T1)
    End Function

    Public Overridable Function GetSourceItemType(ByVal destinationType As System.Type) As System.Type Implements Providers.IModuleFlow.GetSourceItemType
        Return Nothing
    End Function

    ''' <summary>
    ''' The main item type always comes first, followed by whatever the subclass adds.
    ''' </summary>
    Public Function GetContentTypes() As List(Of System.Type) Implements Providers.IModuleFlow.GetContentTypes
        Dim result As New List(Of Type)
        result.Add(GetType(T))
        result.AddRange(GetAdditionalContentTypes)
        Return result
    End Function
End Class
End Namespace
