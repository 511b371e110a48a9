' Registry mapping DNN desktop modules and module definitions to module-flow providers declared in
' an XML config file in the workflow module's directory. Both dictionaries are created together on
' first access under one lock. Each ModuleFlowProvider element is instantiated by reflection from
' its type name and registered under its desktop module ID and its definition IDs. Lookups by
' module ID first resolve the effective definition ID, which for a workflow wrapper module is the
' wrapped definition stored in its wrapper settings, and cache that per module. Once built, the
' maps are not rebuilt by this code.
Imports Pelviza.Collections
Imports Pelviza.Services
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Services
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports System.Web
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Namespace Business

Public Module ModuleFlowFactory

#Region " Private Members "

    Private _ModuleFlowsByDesktopModule As Dictionary(Of Integer, Providers.IModuleFlow)
    Private _ModuleFlowsByDefinition As Dictionary(Of Integer, Providers.IModuleFlow)
    ''' <summary>
    ''' Guards the one-time creation of both provider maps.
    ''' </summary>
    Private ReadOnly _InitLock As New Object

#End Region

#Region " Private Properties "

    ''' <summary>
    ''' InitModuleFlows fills both maps, so whichever property is read first builds the other as
    ''' well.
    ''' </summary>
    Private ReadOnly Property ModuleFlowsByDesktopModule() As Dictionary(Of Integer, Providers.IModuleFlow)
        Get
            SyncLock _InitLock
                ' The Nothing check sits inside the lock so that concurrent first callers build
                ' the maps only once.
                If _ModuleFlowsByDesktopModule Is Nothing Then
                    InitModuleFlows()
                End If
            End SyncLock
            Return _ModuleFlowsByDesktopModule
        End Get
    End Property

    Private ReadOnly Property ModuleFlowsByDefinition() As Dictionary(Of Integer, Providers.IModuleFlow)
        Get
            SyncLock _InitLock
                If _ModuleFlowsByDefinition Is Nothing Then
                    InitModuleFlows()
                End If
            End SyncLock
            Return _ModuleFlowsByDefinition
        End Get
    End Property


#End Region

#Region " Public Functions "

    Public Function IsSupportedDesktopModule(ByVal dmid As Integer) As Boolean
        Return ModuleFlowsByDesktopModule.ContainsKey(dmid)
    End Function

    Public Function IsSupportedModuleDef(ByVal moddefid As Integer) As Boolean
        Return ModuleFlowsByDefinition.ContainsKey(moddefid)
    End Function

    ''' <summary>
    ''' Caches each module ID's effective definition ID. It also serves as its own lock object.
    ''' </summary>
    Private _ModulesDefsByModuleId As New Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Example: module 42 uses the workflow wrapper definition and its wrapper settings hold
    ''' ModuleDefId 17, so 42 maps to 17 and 17 is returned. A module that is not found is not
    ''' cached, so it is looked up again on every call, and the DNN null integer is returned.
    ''' </summary>
    Public Function GetWrappedModuleDefIdByModuleId(ByVal moduleId As Integer) As Integer
        Dim objModCtl As New DotNetNuke.Entities.Modules.ModuleController

        SyncLock _ModulesDefsByModuleId
        If Not _ModulesDefsByModuleId.ContainsKey(moduleId) Then
            ' Looks the module up with no tab ID.
            Dim objModule As DotNetNuke.Entities.Modules.ModuleInfo = objModCtl.GetModule(moduleId, Null.NullInteger, False)
            If Not objModule Is Nothing Then
                Dim moduleDefId As Integer = objModule.ModuleDefID
                ' For a wrapper module, the definition that matters is the wrapped one, read from
                ' the module's wrapper settings rather than from the module record.
                If WorkflowController.IsWorkflowModule(moduleDefId) Then
                    Dim objWrapperSettings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleId)
                    moduleDefId = objWrapperSettings.ModuleDefId
                End If
                _ModulesDefsByModuleId(moduleId) = moduleDefId
            End If

        End If
        If _ModulesDefsByModuleId.ContainsKey(moduleId) Then
            Return _ModulesDefsByModuleId(moduleId)
        End If
        Return Null.NullInteger
        End SyncLock

    End Function


    ''' <summary>
    ''' Returns Nothing when the module is unknown or when its effective definition has no
    ''' registered provider.
    ''' </summary>
    Public Function GetModuleFlowByModuleId(ByVal moduleID As Integer) As Providers.IModuleFlow

        Dim modDefId As Integer = GetWrappedModuleDefIdByModuleId(moduleID)

        If Not modDefId = Null.NullInteger Then
            Return GetModuleFlowByModuleDefId(modDefId)
        End If
        Return Nothing


    End Function

    Public Function GetModuleFlowByModuleDefId(ByVal moduleDefId As Integer) As Providers.IModuleFlow
        If ModuleFlowsByDefinition.ContainsKey(moduleDefId) Then
            Return ModuleFlowsByDefinition(moduleDefId)
        End If
        Return Nothing
    End Function

    Public Function GetModuleFlowByDesktopModule(ByVal dmid As Integer) As Providers.IModuleFlow
        If ModuleFlowsByDesktopModule.ContainsKey(dmid) Then
            Return ModuleFlowsByDesktopModule(dmid)
        End If
        Return Nothing
    End Function

#End Region

#Region " Private functions "

    Private Sub InitModuleFlows()
        ' Both dictionaries are assigned before loading. A failure inside LoadProviders therefore
        ' leaves them present but incomplete, and the lazy Nothing checks will not retry.
        _ModuleFlowsByDefinition = New Dictionary(Of Integer, Providers.IModuleFlow)
        _ModuleFlowsByDesktopModule = New Dictionary(Of Integer, Providers.IModuleFlow)

        LoadProviders()
    End Sub


    ''' <summary>
    ''' The name is "DesktopModuleName" or "DesktopModuleName|DefinitionName". "MyModule|MyDef"
    ''' registers only that definition, and "MyModule" registers every definition of the desktop
    ''' module. An unknown desktop module registers nothing, and a later entry for the same ID
    ''' replaces an earlier one.
    ''' </summary>
    Private Sub AddModuleFlowByModuleName(ByVal moduleName As String, ByVal provider As Providers.IModuleFlow)
        Dim nameArray() As String = (moduleName).Split(CChar("|"))

        Dim objDesktopModuleCtl As New DotNetNuke.Entities.Modules.DesktopModuleController
        Dim objModDefCtl As New DotNetNuke.Entities.Modules.Definitions.ModuleDefinitionController


        Dim objDesktopModuleInfo As DotNetNuke.Entities.Modules.DesktopModuleInfo = objDesktopModuleCtl.GetDesktopModuleByModuleName(nameArray(0))
        If Not objDesktopModuleInfo Is Nothing Then
            _ModuleFlowsByDesktopModule(objDesktopModuleInfo.DesktopModuleID) = provider
            If nameArray.Length > 1 Then
                ' If no definition has that name, objModDef is Nothing, and the next line throws.
                ' LoadProviders catches and logs this, after the desktop module entry has already
                ' been added.
                Dim objModDef As DotNetNuke.Entities.Modules.Definitions.ModuleDefinitionInfo = objModDefCtl.GetModuleDefinitionByName(objDesktopModuleInfo.DesktopModuleID, nameArray(1))

                _ModuleFlowsByDefinition(objModDef.ModuleDefID) = provider
            Else
                Dim objModules As ArrayList = objModDefCtl.GetModuleDefinitions(objDesktopModuleInfo.DesktopModuleID)
                For Each objModDef As DotNetNuke.Entities.Modules.Definitions.ModuleDefinitionInfo In objModules
                    _ModuleFlowsByDefinition(objModDef.ModuleDefID) = provider
                Next
            End If
        End If


    End Sub

    Private Sub LoadProviders()
        Dim filePath As String = ""

        ' The config file is looked up in the folder of the workflow module's own definition.
        filePath = Path.Combine(NukeHelper.GetModuleDirectoryMapPath(WorkflowController.ModuleWorkflowDefId), "Pelviza.ModuleWorkFlows.Providers.config")
        Dim objXMLDoc As New XmlDocument
        ' A missing or malformed config file is not caught here. The exception leaves
        ' InitModuleFlows and reaches the first caller.
        objXMLDoc.Load(filePath)
        Dim objProvidersNode As XmlNode = objXMLDoc.SelectSingleNode("ModuleWorkFlows/ModuleFlowProviders")
        If Not objProvidersNode Is Nothing Then

            Dim strprovType As String = ""

            Dim name As String = ""

            ' Each provider is loaded inside its own Try, so one bad entry is logged and skipped
            ' while the rest still register.
            For Each xmlProvider As XmlNode In objProvidersNode.SelectNodes("ModuleFlowProvider")
                Try

                    ' A missing attribute makes GetNamedItem return Nothing, and the resulting
                    ' exception is handled by the Catch below.
                    strprovType = xmlProvider.Attributes.GetNamedItem("type").Value.ToString
                    name = xmlProvider.Attributes.GetNamedItem("name").Value.ToString

                    Dim objProvider As Providers.IModuleFlow = CType(ReflectionHelper.CreateObject(strprovType), Providers.IModuleFlow)
                    AddModuleFlowByModuleName(name, objProvider)
                Catch ex As Exception
                    Dim message As String = String.Format("Could not load provider {0} for module {1}. Checkthe corresponding assembly or delete the declaration in the xml config file", strprovType, name)
                    Exceptions.LogException(New InvalidOperationException(message, ex))
                End Try
            Next
        End If

    End Sub

#End Region

End Module

End Namespace
