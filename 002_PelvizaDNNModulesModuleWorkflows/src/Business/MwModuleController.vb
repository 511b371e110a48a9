Imports SD.LLBLGen.Pro.ORMSupportClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.HelperClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Settings
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security.Permissions

Namespace Business

    ''' <summary>
    ''' The modules of the workflow: their page, their copies (cloning a module with its settings,
    ''' permissions and content) and the merge of a draft page's modules into the page.
    ''' </summary>
    Public Module MwModuleController

#Region "Additional Module Attributes"

        ''' <summary>
        ''' Fetches the attribute row by its key, the module id. It returns Nothing when FetchEntity
        ''' finds no row, which is how callers tell that a module has no workflow attributes. The
        ''' adapter is disposed even on the early return inside Using.
        ''' </summary>
        Public Function GetAdditionalModuleAttributes(ByVal moduleId As Integer) As MwAdditionalModuleAttributesEntity
            Using adapter As New ModuleWorkflowsAdapter
                Dim attributes As New MwAdditionalModuleAttributesEntity(moduleId)
                If adapter.FetchEntity(attributes) Then
                    Return attributes
                End If
            End Using
            Return Nothing
        End Function

        ''' <summary>The workflow modules of a page; with wrappedOnly, only the wrapped ones.</summary>
        Public Function GetAdditionalModuleAttributesForTab(ByVal tabId As Integer, ByVal wrappedOnly As Boolean) As EntityCollection(Of MwAdditionalModuleAttributesEntity)
            Dim attributes As New EntityCollection(Of MwAdditionalModuleAttributesEntity)
            Using adapter As New ModuleWorkflowsAdapter
                ' Loads every attribute row whose TabId equals tabId, whatever the module's
                ' definition.
                adapter.FetchEntityCollection(attributes, New RelationPredicateBucket(New PredicateExpression(MwAdditionalModuleAttributesFields.TabId = tabId)))
            End Using
            If wrappedOnly Then
                ' Removes the rows whose module's definition is not the wrapper's. Each row costs
                ' one DNN module lookup. A module DNN no longer knows yields -1, so it is removed
                ' unless ModuleWrapperDefId is -1 itself.
                attributes.RemoveAll(Function(a) ModuleDefIdOf(a.ModuleId) <> WorkflowController.ModuleWrapperDefId)
            End If
            Return attributes
        End Function

        Private Function ModuleDefIdOf(ByVal moduleId As Integer) As Integer
            ' Looks the module up with tab id -1, so no page is needed. Nothing becomes -1.
            Dim objModule As ModuleInfo = New ModuleController().GetModule(moduleId, -1)
            Return If(objModule Is Nothing, -1, objModule.ModuleDefID)
        End Function

        ''' <summary>
        ''' Works as an upsert: it updates the existing row or creates one keyed by moduleId, then
        ''' SaveEntity writes it. For example, moving module 40 from tab 7 to tab 12 leaves one row,
        ''' (40, 12).
        ''' </summary>
        Public Sub UpdateAdditionalModuleAttributes(ByVal moduleId As Integer, ByVal tabId As Integer)
            Dim attributes As MwAdditionalModuleAttributesEntity = GetAdditionalModuleAttributes(moduleId)
            If attributes Is Nothing Then
                attributes = New MwAdditionalModuleAttributesEntity(moduleId)
            End If
            attributes.TabId = tabId
            Using adapter As New ModuleWorkflowsAdapter
                adapter.SaveEntity(attributes)
            End Using
        End Sub

        Public Sub DeleteAdditionalModuleAttributes(ByVal moduleId As Integer)
            Using adapter As New ModuleWorkflowsAdapter
                ' Deletes by key alone, building an entity that holds only the module id instead
                ' of fetching the row first.
                adapter.DeleteEntity(New MwAdditionalModuleAttributesEntity(moduleId))
            End Using
        End Sub

        ''' <summary>The page of a module under the workflow, else the page DNN has it on.</summary>
        Public Function GetTabIdByModuleId(ByVal moduleId As Integer) As Integer
            ' The tab stored in the attributes wins over DNN's. A copy recorded on tab 12 returns
            ' 12 even if NukeHelper would report another tab.
            Dim attributes As MwAdditionalModuleAttributesEntity = GetAdditionalModuleAttributes(moduleId)
            If attributes IsNot Nothing Then
                Return attributes.TabId
            End If
            Return NukeHelper.GetTabIdByModuleId(moduleId)
        End Function

#End Region

#Region "Copies"

        ''' <summary>
        ''' Adds a copy of a module on a page: its title, settings and permissions (with the draft
        ''' permissions when asked), and its content unless the copy starts empty (AddContent). With a
        ''' link type other than -1 the copy is linked to the module. Returns the copy's id.
        ''' </summary>
        Public Function CloneModule(ByVal moduleId As Integer, ByVal tabId As Integer, ByVal settings As WrapperSettings, ByVal editMode As EditContentMode, ByVal setDraftPermission As Boolean, ByVal linkType As Integer) As Integer
            Dim controller As New ModuleController
            ' The source is fetched on the tab given by GetTabIdByModuleId, so a module under the
            ' workflow is looked up on the tab recorded for it.
            Dim source As ModuleInfo = controller.GetModule(moduleId, GetTabIdByModuleId(moduleId))
            Dim copy As New ModuleInfo
            copy.Initialize(source.PortalID)
            copy.TabID = tabId
            copy.ModuleDefID = source.ModuleDefID
            copy.ModuleTitle = source.ModuleTitle
            copy.PaneName = source.PaneName
            copy.ModuleOrder = source.ModuleOrder
            copy.ContainerSrc = source.ContainerSrc
            copy.InheritViewPermissions = source.InheritViewPermissions
            ' The copy must be added first, because its new id is needed for the settings, the
            ' permissions, the attributes and the link below.
            Dim copyId As Integer = controller.AddModule(copy)

            ' Each module setting is written to the copy as a string, one key at a time.
            For Each setting As DictionaryEntry In controller.GetModuleSettings(moduleId)
                controller.UpdateModuleSetting(copyId, setting.Key.ToString, setting.Value.ToString)
            Next
            controller.CopyTabModuleSettings(source, copy)

            Dim permissions As New ModulePermissionCollection
            For Each permission As ModulePermissionInfo In source.ModulePermissions
                permission.ModuleID = copyId
                ' Pointing each permission at the copy and resetting its id to -1 makes it a new
                ' permission row for the copy, not an update of the source's row.
                permission.ModulePermissionID = -1
                permissions.Add(permission)
            Next
            copy.ModulePermissions = permissions
            If setDraftPermission Then
                ' Draft permissions are set before UpdateModule, so they are saved together with
                ' the copied permissions.
                WorkFlowPermissions.SetModuleDraftPermission(copy)
            End If
            controller.UpdateModule(copy)
            ' Records the copy's tab, so later calls to GetTabIdByModuleId(copyId) return tabId.
            UpdateAdditionalModuleAttributes(copyId, tabId)

            If editMode <> EditContentMode.AddContent Then
                ' The flow is chosen by the definition id in the wrapper settings, not by
                ' source.ModuleDefID. When there is no flow, the copy keeps its settings but gets
                ' no content.
                Dim flow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleDefId(settings.ModuleDefId)
                If flow IsNot Nothing Then
                    ' A contentId of -1 copies every item of the source.
                    CopyModuleContent(moduleId, settings, copyId, flow, -1)
                End If
            End If
            ' A linkType of -1 means no link. Otherwise the integer is cast to LinkType, so a
            ' Translate link makes GetLocalizedModuleOrigineId(copyId) return moduleId.
            If linkType <> -1 Then
                MwLinkController.UpdateModuleLink(moduleId, copyId, CType(linkType, LinkType))
            End If
            Return copyId
        End Function

        ''' <summary>Adds the items of a module (all, or the one of contentId) to another module.</summary>
        Public Sub CopyModuleContent(ByVal sourceModuleId As Integer, ByVal settings As WrapperSettings, ByVal targetModuleId As Integer, ByVal flow As IModuleFlow, ByVal contentId As Integer)
            ' When the flow has no controller for its main item type, the method returns without
            ' copying anything.
            Dim controller As IModuleController = flow.GetModuleController(flow.GetMainItemType)
            If controller Is Nothing Then
                Exit Sub
            End If
            Dim items As List(Of Object)
            ' With -1 every item of the source is added. With a content id only that item is
            ' added, and a missing item adds nothing.
            If contentId = -1 Then
                items = controller.GetItems(sourceModuleId)
            Else
                items = New List(Of Object)
                Dim item As Object = controller.GetItem(sourceModuleId, contentId)
                If item IsNot Nothing Then
                    items.Add(item)
                End If
            End If
            For Each item As Object In items
                ' Items are added one at a time to the target. Items already on the target stay,
                ' so callers wanting a replacement delete them first, as UpdateOriginModules does.
                controller.AddItem(targetModuleId, item)
            Next
        End Sub

        ''' <summary>
        ''' Merges the modules of an approved draft page into its page: a copy replaces the title,
        ''' settings and content of the module it was copied from and is deleted; a module added on the
        ''' draft moves to the page.
        ''' </summary>
        Public Sub UpdateOriginModules(ByVal copyTabId As Integer, ByVal originTabId As Integer)
            Dim controller As New ModuleController
            ' Keyed by module id, so a copy's link origin can be looked up directly.
            Dim originModules As Dictionary(Of Integer, ModuleInfo) = controller.GetTabModules(originTabId)
            For Each copy As ModuleInfo In controller.GetTabModules(copyTabId).Values
                Dim link As MwLinkModulesEntity = MwLinkController.GetModuleLinkCopy(copy.ModuleID)
                ' A copy is merged only when it has a link, of any type, and its origin is among
                ' the modules of originTabId. Every other module of the draft page falls to the
                ' move branch.
                If link IsNot Nothing AndAlso originModules.ContainsKey(link.ModuleIDOrigin) Then
                    Dim origin As ModuleInfo = originModules(link.ModuleIDOrigin)
                    origin.ModuleTitle = copy.ModuleTitle
                    controller.UpdateModule(origin)
                    ' Clearing the origin's settings first makes the result exactly the copy's
                    ' settings. If the origin had A and B and the copy has only A, the origin ends
                    ' with only A, holding the copy's value.
                    controller.DeleteModuleSettings(origin.ModuleID)
                    For Each setting As DictionaryEntry In controller.GetModuleSettings(copy.ModuleID)
                        controller.UpdateModuleSetting(origin.ModuleID, setting.Key.ToString, setting.Value.ToString)
                    Next
                    ' The tab-module settings are cleared and copied in the same way, so none of
                    ' the origin's remain.
                    controller.DeleteTabModuleSettings(origin.TabModuleID)
                    controller.CopyTabModuleSettings(copy, origin)
                    Dim settings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, copy.ModuleID)
                    ' Uses the wrapper settings' definition, or the copy's own definition when
                    ' that is -1.
                    Dim flow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleDefId(If(settings.ModuleDefId = -1, copy.ModuleDefID, settings.ModuleDefId))
                    If flow IsNot Nothing AndAlso flow.GetModuleController(flow.GetMainItemType) IsNot Nothing Then
                        Dim itemController As IModuleController = flow.GetModuleController(flow.GetMainItemType)
                        ' Deleting the origin's items before copying makes its content equal to
                        ' the copy's, not a union of the two.
                        For Each item As Object In itemController.GetItems(origin.ModuleID)
                            itemController.DeleteItem(item)
                        Next
                        CopyModuleContent(copy.ModuleID, settings, origin.ModuleID, flow, -1)
                    End If
                    ' The copy is deleted only after its content has been read into the origin.
                    DeleteModule(copy.ModuleID)
                Else
                    copy.TabID = originTabId
                    ' An unmerged module is added to the origin page from its own ModuleInfo. Its
                    ' recorded tab is then updated, so GetTabIdByModuleId returns originTabId.
                    controller.AddModule(copy)
                    UpdateAdditionalModuleAttributes(copy.ModuleID, originTabId)
                End If
            Next
        End Sub

        ''' <summary>Deletes a copy of a module: its workflow attributes, its link and the module (its history stays).</summary>
        Public Sub DeleteModule(ByVal moduleId As Integer)
            ' The workflow attribute row and the link row are removed before DNN deletes the
            ' module.
            DeleteAdditionalModuleAttributes(moduleId)
            MwLinkController.DeleteModuleLink(moduleId)
            Dim controller As New ModuleController
            controller.DeleteModule(moduleId)
        End Sub

#End Region

    End Module

End Namespace
