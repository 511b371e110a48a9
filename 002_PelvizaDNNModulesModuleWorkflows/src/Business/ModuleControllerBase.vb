' Base class for typed module controllers. The untyped interface members cast their arguments to
' T, or copy results into object lists, and forward to the generic "G" members that subclasses
' must supply. It also provides defaults: the settings scope is module settings, the cache key is
' the full name of T, version IDs map to the DNN null integer, and adding a comment does nothing.
' The controller version is the version of the assembly declaring T, computed once per item type.
Imports Pelviza.Collections
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.FileSystem
Imports System.Web.UI
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Services.Cache

Imports Pelviza.Services


Imports Pelviza.DNN.Settings
Imports System.Reflection
Imports System.Xml.Serialization



Namespace Business
Public MustInherit Class ModuleControllerBase(Of T)
    Implements Pelviza.DNN.Modules.ModuleWorkflows.Providers.IModuleController(Of T)

#Region "Statics and Consts"

    ''' <summary>
    ''' Shared fields of a generic class exist once per closed type, so each ModuleControllerBase(Of
    ''' T) has its own dictionary, and it only ever holds the key GetType(T).
    ''' </summary>
    Private Shared _ControllerVersions As New Dictionary(Of Type, Version)

    ''' <summary>
    ''' Reads the version from the assembly that declares T on first access, then serves it from the
    ''' cache.
    ''' </summary>
    Public Shared ReadOnly Property ControllerVersion() As System.Version
        Get
            If Not _ControllerVersions.ContainsKey(GetType(T)) Then
                Dim version As Version = GetType(T).Assembly.GetName.Version
                _ControllerVersions(GetType(T)) = version
            End If
            Return _ControllerVersions(GetType(T))
        End Get
    End Property
#End Region

    Public Function AddItem(ByVal moduleID As Integer, ByVal item As Object) As Integer Implements Providers.IModuleController(Of T).AddItem
        ' CType fails with an InvalidCastException when a non-Nothing item is not a T, so callers
        ' must pass the controller's own item type.
        Return AddItemG(moduleID, CType(item, T))
    End Function

    Public Sub DeleteItem(ByVal item As Object) Implements Providers.IModuleController(Of T).DeleteItem
        DeleteItemG(CType(item, T))
    End Sub

    ''' <summary>
    ''' The key values pass through unchanged as one array, so GetItemG receives the same pKey the
    ''' caller gave.
    ''' </summary>
    Public Function GetItem(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As Object Implements Providers.IModuleController(Of T).GetItem
        Return GetItemG(moduleId, pKey)
    End Function

    Public Function GetItems(ByVal moduleId As Integer) As List(Of Object) Implements Providers.IModuleController(Of T).GetItems
        Dim tmpList As List(Of T) = GetItemsG(moduleId)
        ' A List(Of T) cannot be cast to List(Of Object), so the items are copied one by one into
        ' a new list sized to the source count.
        Dim Result As New List(Of Object)(tmpList.Count)
        For Each objInfo As Object In tmpList
            Result.Add(objInfo)
        Next
        Return Result
    End Function

    Public Sub UpdateItem(ByVal item As Object) Implements Providers.IModuleController(Of T).UpdateItem
        UpdateItemG(CType(item, T))
    End Sub

    ''' <summary>
    ''' Cuts Message so that the result plus "..." fits in TailleResume characters, breaking at a
    ''' word boundary. Example: "hello world foo" with 10 gives 7, giving "hello w"; index 7 is not
    ''' a space, so the text is cut back to the last space, giving "hello...". A message that
    ''' already fits is returned whole with no ellipsis. TailleResume must be at least 3, or
    ''' Substring gets a negative length.
    ''' </summary>
    Private Function GetResumeMessage(ByVal Message As String, ByVal TailleResume As Integer)
        TailleResume -= 3
        Dim result As String
        If (TailleResume > Message.Length) Then
            TailleResume = Message.Length
        End If
        result = Message.Substring(0, TailleResume)
        If Message.Length > TailleResume Then
            ' When the cut falls in the middle of a word, the partial word is dropped by cutting
            ' at the last space in the kept text.
            If Message.Chars(TailleResume) <> " " Then
                result = Left(result, result.LastIndexOf(" "))
            Else
                result = Left(result, TailleResume)
            End If
            result += "..."
        End If
        Return result
    End Function

    Public Overridable Function GetScope() As SettingsScope Implements Providers.IModuleController.GetScope
        Return SettingsScope.ModuleSettings
    End Function

    Public Overridable Function GetCacheKey() As String Implements Providers.IModuleController.GetCacheKey
        Return GetType(T).FullName
    End Function

    ''' <summary>
    ''' The DNN null integer means no item corresponds to the version. Subclasses with versioning
    ''' override this.
    ''' </summary>
    Public Overridable Function GetItemIdFromVersionId(ByVal VersionId As Integer) As Integer Implements Providers.IModuleController.GetItemIdFromVersionId
        Return Null.NullInteger
    End Function

    Public Overridable Sub AddComment(ByVal commentaire As Object) Implements Providers.IModuleController.AddComment
    End Sub

    Public MustOverride Function GetControlKey() As String Implements Providers.IModuleController.GetControlKey

    Public MustOverride Function GetQueryString() As String Implements Providers.IModuleController.GetQueryString

    Public MustOverride Function GetEditControlKey() As String Implements Providers.IModuleController.GetEditControlKey

    Public MustOverride Function GetEditQueryString() As String Implements Providers.IModuleController.GetEditQueryString

    Public MustOverride Function GetDisplayProperties() As List(Of String) Implements Providers.IModuleController.GetDisplayProperties

    ''' <summary>
    ''' These abstract members are the typed storage operations that the untyped wrappers above
    ''' delegate to.
    ''' </summary>
    Public MustOverride Function GetItemsCountG(ByVal moduleID As Integer) As Integer Implements Providers.IModuleController(Of T).GetItemsCountG

    Public MustOverride Function AddItemG(ByVal moduleID As Integer, ByVal item As T) As Integer Implements Providers.IModuleController(Of T).AddItemG

    Public MustOverride Sub DeleteItemG(ByVal item As T) Implements Providers.IModuleController(Of T).DeleteItemG

    Public MustOverride Function GetItemG(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As T Implements Providers.IModuleController(Of T).GetItemG

    Public MustOverride Function GetItemsG(ByVal moduleId As Integer) As List(Of T) Implements Providers.IModuleController(Of T).GetItemsG

    Public MustOverride Sub UpdateItemG(ByVal item As T) Implements Providers.IModuleController(Of T).UpdateItemG

    Public MustOverride Function GetLastItemG(ByVal moduleID As Integer) As Integer Implements Providers.IModuleController(Of T).GetLastItemG

End Class
End Namespace
