' Runs the draft-and-publish cycle for DotNetNuke pages (tabs). It keeps per-tab workflow rows
' (attributes, categories and copy-to-origin links) through the LLBLGen adapter, and drives the
' DotNetNuke tab and permission APIs. CopyTab builds a draft copy of a tab with its modules,
' localizer items and draft permissions. ApproveTab either merges a linked copy back into its
' origin and deletes the copy, or publishes an unlinked tab in place. DeleteTab and
' DeleteAdditionalTabAttributes remove the workflow rows before the DotNetNuke tab itself. No two
' methods share an adapter, so a multi-step operation runs as separate database calls.
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Common
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.HelperClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.Services
Imports SD.LLBLGen.Pro.ORMSupportClasses
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Users
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Settings

Namespace Business
    ''' <summary>
    ''' Class used for creating, moving and publishing a tab
    ''' </summary>
    ''' <remarks></remarks>
    Public Module MwTabController

#Region "Additional Modules Attributes"

        ''' <summary>
        ''' Loads every additional-attributes row with its link-tab and history rows prefetched in
        ''' the same fetch, so callers can walk those relations without further queries. An empty
        ''' table gives Nothing rather than an empty collection, so callers must test for Nothing.
        ''' </summary>
        Public Function GetAllAdditionalTabAttributes() As EntityCollection(Of MwAdditionalTabAttributesEntity)
            Using adpt As New ModuleWorkflowsAdapter()
                Dim Attributes As New EntityCollection(Of MwAdditionalTabAttributesEntity)
                Dim pp As New PrefetchPath2(2)

                'Prefetch path for the related entity
                pp.Add(MwAdditionalTabAttributesEntity.PrefetchPathMwLinkTabs)
                pp.Add(MwAdditionalTabAttributesEntity.PrefetchPathMwTabHistory)
                'fetching the collection
                adpt.FetchEntityCollection(Attributes, Nothing, pp)
                If Attributes.Count > 0 Then
                    Return Attributes
                End If
            End Using
            Return Nothing
        End Function

        Public Function GetAdditionalTabAttributes(ByVal TabID As Integer) As MwAdditionalTabAttributesEntity
            Using adpt As New ModuleWorkflowsAdapter()
                Dim Attr As MwAdditionalTabAttributesEntity

                ' Building the entity with the TabID sets its primary key, and FetchEntity fills
                ' it from the row holding that key.
                Attr = New MwAdditionalTabAttributesEntity(TabID)
                adpt.FetchEntity(Attr)

                ' After a successful fetch the entity is no longer dirty. When no row has this
                ' TabID, the key set in the constructor keeps it dirty, so a dirty entity means
                ' "not found" and Nothing is returned.
                If Attr.IsDirty Then
                    Return Nothing
                End If
                Return Attr
            End Using
        End Function

        ''' <summary>
        ''' Makes sure an attributes row exists for the tab: it inserts a new one when none is found
        ''' and otherwise saves the existing one back. GetAdditionalTabAttributes opens its own
        ''' adapter; the one opened here is used only for the save.
        ''' </summary>
        Public Function UpdateAdditionalTabAttributes(ByVal TabID As Integer) As MwAdditionalTabAttributesEntity
            Using adpt As New ModuleWorkflowsAdapter()
                Dim Attr As MwAdditionalTabAttributesEntity

                Attr = GetAdditionalTabAttributes(TabID)
                If Attr Is Nothing Then
                    Attr = New MwAdditionalTabAttributesEntity(TabID)
                End If
                ' For a fetched row this writes the value it already holds; for a new entity it
                ' repeats the key given to the constructor.
                Attr.TabId = TabID

                ' The True argument makes the adapter refetch after saving, so the returned entity
                ' holds the values as stored.
                adpt.SaveEntity(Attr, True)

                Return Attr
            End Using
        End Function

#End Region

#Region "Categories"

        ''' <summary>
        ''' Returns the category rows linked to the tab. Unlike GetAllAdditionalTabAttributes, it
        ''' returns an empty collection rather than Nothing when there are none.
        ''' </summary>
        Public Function GetTabCategories(ByVal TabId As Integer) As EntityCollection(Of MwTabCategoryEntity)
            Dim Categories As New EntityCollection(Of MwTabCategoryEntity)
            Dim filter As New RelationPredicateBucket(New PredicateExpression(MwTabCategoryFields.TabID = TabId))
            Using adpt As New ModuleWorkflowsAdapter
                adpt.FetchEntityCollection(Categories, filter)
            End Using
            Return Categories
        End Function

        ''' <summary>
        ''' Adds only the missing category links and never removes existing categories that are
        ''' absent from the list. A Nothing or empty list returns without touching the database. A
        ''' ModuleCategoryId of -1 leaves ModuleIDCategory unset on the new rows.
        ''' </summary>
        Public Sub UpdateTabCategories(ByVal TabID As Integer, ByVal CategoriesIds As List(Of Int32), Optional ByVal ModuleCategoryId As Int32 = -1)
            If Not (CategoriesIds Is Nothing) AndAlso CategoriesIds.Count > 0 Then
                Dim Categories As New EntityCollection(Of MwTabCategoryEntity)
                Dim filter As New RelationPredicateBucket(New PredicateExpression(MwTabCategoryFields.TabID = TabID))
                Using adpt As New ModuleWorkflowsAdapter
                    ' Existing rows are loaded first so the loop can tell which categories the tab
                    ' already has.
                    adpt.FetchEntityCollection(Categories, filter)

                    For Each CategoryId As Int32 In CategoriesIds

                        ' FindMatches tests the predicate in memory over the loaded collection,
                        ' which includes entities added earlier in this loop, so an ID repeated in
                        ' the input is added once. Example: the tab has {3} and the input is {3,
                        ' 5, 5}, so only one new row, for 5, is added.
                        Dim infoTabCategory As List(Of Integer) = Categories.FindMatches(New PredicateExpression(MwTabCategoryFields.CategoryID = CategoryId))
                        If infoTabCategory.Count = 0 Then
                            Dim objTabCategory As New MwTabCategoryEntity
                            objTabCategory.TabID = TabID
                            objTabCategory.CategoryID = CategoryId
                            If ModuleCategoryId <> -1 Then
                                objTabCategory.ModuleIDCategory = ModuleCategoryId
                            End If
                            Categories.Add(objTabCategory)
                        End If
                    Next

                    ' Only new or changed entities are written, so the unchanged rows fetched
                    ' above produce no updates.
                    adpt.SaveEntityCollection(Categories)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Deletes all category rows of the tab in one statement without loading them; the entity
        ''' type is passed by its enum name.
        ''' </summary>
        Public Sub DeleteTabCategories(ByVal TabID As Integer)
            Using adpt As New ModuleWorkflowsAdapter
                Dim filter As New RelationPredicateBucket(New PredicateExpression(MwTabCategoryFields.TabID = TabID))
                adpt.DeleteEntitiesDirectly(EntityType.MwTabCategoryEntity.ToString, filter)
            End Using
        End Sub

#End Region

#Region "public API Functions"

        ''' <summary>
        ''' Removes the workflow records of a tab in this order: link, categories, history,
        ''' comments, attribute rows of the tab's modules, and finally the tab's own attributes row.
        ''' It does not touch the DotNetNuke tab; DeleteTab calls this first and then deletes the
        ''' tab.
        ''' </summary>
        Public Sub DeleteAdditionalTabAttributes(ByVal TabID As Integer)
            DeleteTabLink(TabID)
            DeleteTabCategories(TabID)
            HistoryController.DeleteHistory(WorkflowTarget.Pages, TabID)
            CommentController.DeleteComments(WorkflowTarget.Pages, TabID)

            'Delete AdditionalModuleAttributes
            Dim AddModAttriblist As EntityCollection(Of MwAdditionalModuleAttributesEntity) = MwModuleController.GetAdditionalModuleAttributesForTab(TabID, False)
            ' Each module row returned for the tab is cleaned up by module id through
            ' MwModuleController.
            For Each AddModuleAttribute As MwAdditionalModuleAttributesEntity In AddModAttriblist
                MwModuleController.DeleteAdditionalModuleAttributes(AddModuleAttribute.ModuleId)
            Next
            'Delete AdditionalTAbAttributes
            Using adpt As New ModuleWorkflowsAdapter()
                ' An entity built from its key is deleted by primary key without being fetched
                ' first.
                Dim attr As New MwAdditionalTabAttributesEntity(TabID)
                adpt.DeleteEntity(attr)
            End Using

        End Sub

        'Gets the MwLinkTabsEntity depending on TabId value 
        'It should only get the copy tab 
        Public Function GetTabLink(ByVal TabId As Int32) As MwLinkTabsEntity
            ' The filter matches a link row in which the tab is either the copy or the origin, so
            ' a tab id in either role finds its link. When several rows match, the first one
            ' returned is used; Nothing means the tab has no link.
            Dim Entities As New EntityCollection(Of MwLinkTabsEntity)
            'Filter to get the copy tab
            Dim filter As New RelationPredicateBucket(New PredicateExpression(MwLinkTabsFields.TabIdcopy = TabId))
            filter.PredicateExpression.AddWithOr(New PredicateExpression(MwLinkTabsFields.TabIdorigin = TabId))

            Using adpt As New ModuleWorkflowsAdapter
                adpt.FetchEntityCollection(Entities, filter)
                If Entities.Count > 0 Then
                    Return Entities(0)
                End If
            End Using
            Return Nothing
        End Function


        ''' <summary>
        ''' Given an origin tab, returns the id of its draft copy, or Null.NullInteger (-1 in
        ''' DotNetNuke) when no link lists the tab as origin. Example: with a link from origin 42 to
        ''' copy 57, DraftTabExist(42) returns 57 and DraftTabExist(57) returns -1.
        ''' </summary>
        Public Function DraftTabExist(ByVal TabId As Int32) As Int32

            Dim Entities As New EntityCollection(Of MwLinkTabsEntity)
            'Filter to get the copy tab
            Dim filter As New RelationPredicateBucket(New PredicateExpression(MwLinkTabsFields.TabIdorigin = TabId))

            Using adpt As New ModuleWorkflowsAdapter
                adpt.FetchEntityCollection(Entities, filter)
                If Entities.Count > 0 Then
                    Return Entities(0).TabIdcopy
                End If
            End Using
            Return DotNetNuke.Common.Utilities.Null.NullInteger
        End Function
        'update the link between the origin tab and the copy tab. This function should be call by the copy tab 
        Public Sub UpdateTabLink(ByVal TabIdOrigine As Int32, ByVal TabIdCopy As Int32)
            ' The link row is keyed by the copy tab id. An existing link found for TabIdCopy gets
            ' its origin replaced; otherwise a new row keyed by the copy id is created with that
            ' origin.
            Using adpt As New ModuleWorkflowsAdapter
                ' GetTabLink opens its own adapter; the one opened above is used only for the
                ' save.
                Dim entity As MwLinkTabsEntity = GetTabLink(TabIdCopy)
                If entity Is Nothing Then
                    entity = New MwLinkTabsEntity(TabIdCopy)
                End If
                entity.TabIdorigin = TabIdOrigine
                adpt.SaveEntity(entity)
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the link row keyed by the copy tab id without loading it, so the link goes
        ''' together with the tab's other workflow records in DeleteAdditionalTabAttributes.
        ''' </summary>
        Public Sub DeleteTabLink(ByVal TabIdCopy As Int32)
            Using adpt As New ModuleWorkflowsAdapter
                Dim entity As New MwLinkTabsEntity(TabIdCopy)
                adpt.DeleteEntity(entity)

            End Using
        End Sub

        ''' <summary>
        ''' Creates a draft copy of a tab and returns the new tab id. It makes sure the origin has
        ''' an attributes row, then clones and renames the tab and gives the clone draft permissions
        ''' before adding it. Next it records attributes and a Draft history entry, copies localizer
        ''' items, clones each module that is not on all tabs, and finally relinks translated
        ''' modules among the clones.
        ''' </summary>
        Public Function CopyTab(ByVal TabId As Int32, ByVal PortalId As Integer, ByVal CopyPrefix As String, ByVal CopySuffix As String, Optional ByVal linkType As LinkType = LinkType.LinkModule) As Integer
            'Create the Tab Objects 
            Dim objTC As New DotNetNuke.Entities.Tabs.TabController
            Dim MController As New DotNetNuke.Entities.Modules.ModuleController
            ' The origin must have an attributes row before copying, so one is created on demand
            ' for tabs that have never entered the workflow.
            If GetAdditionalTabAttributes(TabId) Is Nothing Then
                UpdateAdditionalTabAttributes(TabId)
            End If
            'Create the Copy Tab 
            Dim TabInf As DotNetNuke.Entities.Tabs.TabInfo = objTC.GetTab(TabId, PortalId, False)
            ' The clone carries over the origin's settings and permission collection, which are
            ' then edited for the draft before the clone is added.
            Dim TabInf2 As DotNetNuke.Entities.Tabs.TabInfo = TabInf.Clone()

            ' Example: prefix "Copy of ", name "Home" and an empty suffix give "Copy of Home".
            TabInf2.TabName = CopyPrefix + TabInf.TabName + CopySuffix
            ' A page-workflow copy becomes a hidden child of the origin, which keeps it out of
            ' menus. Other link types give a visible page under the parent inherited from the
            ' clone.
            If linkType = LinkType.PageWorkFlow Then
                TabInf2.ParentId = TabId
                TabInf2.IsVisible = False
            Else
                TabInf2.IsVisible = True
            End If
            ' Draft permissions are set on the clone before AddTab, so the clone is added already
            ' carrying them.
            SetTabDraftPermission(TabInf2)
            ' AddTab returns the new id, which is stored on the clone so every later step refers
            ' to the copy.
            TabInf2.TabID = objTC.AddTab(TabInf2)
            'UpdateAdditional Tab Attribute for the new Tab Id
            UpdateAdditionalTabAttributes(TabInf2.TabID)

            ' Update The history
            HistoryController.AddHistory(WorkflowTarget.Pages, TabInf2.TabID, StatusType.Draft, DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.UserID)

            ' update The tab Id
            Dim modInfo As DotNetNuke.Entities.Modules.ModuleInfo = WorkflowController.ModuleController.GetModuleByDefinition(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings.PortalId, "DSTabLocalizator")
            ' Items of the module found by that definition name are copied to the new tab: each
            ' item read for the origin is retargeted and added under the copy's id. The step is
            ' skipped when the module, its flow or its controller is not found.
            If Not modInfo Is Nothing Then
                Dim moduleflow As Providers.IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(modInfo.ModuleID)
                If moduleflow IsNot Nothing Then
                    Dim moduleController As Providers.IModuleController = moduleflow.GetModuleController(moduleflow.GetMainItemType)
                    If moduleController IsNot Nothing Then
                        Dim ItemInfoList As List(Of Object) = moduleController.GetItems(TabId)
                        If ItemInfoList.Count > 0 Then
                            For Each ItemInfo As Object In ItemInfoList
                                ' TabId is set through late binding on an Object, so every
                                ' returned item type must expose a writable TabId member at run
                                ' time.
                                ItemInfo.TabId = TabInf2.TabID
                                moduleController.AddItem(TabInf2.TabID, ItemInfo)
                            Next
                        End If
                    End If
                End If
            End If

            'Create the copy modules 
            Dim ModulesUpdated As New Dictionary(Of Integer, Integer)
            ' GetTabModules is keyed by module id, so ModulesUpdated.Add below never meets a
            ' duplicate key.
            Dim TabModules As Dictionary(Of Integer, DotNetNuke.Entities.Modules.ModuleInfo) = MController.GetTabModules(TabId)
            For Each objModule As DotNetNuke.Entities.Modules.ModuleInfo In TabModules.Values
                ' Wrapper settings are read per module. A ModuleDefId of -1 means none is stored,
                ' so the module's own definition id is passed to the clone instead.
                Dim settings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, objModule.ModuleID)
                If settings.ModuleDefId = -1 Then
                    settings.ModuleDefId = objModule.ModuleDefID
                End If

                ' A module that has never entered the workflow first gets an attributes row tied
                ' to the origin tab.
                If MwModuleController.GetAdditionalModuleAttributes(objModule.ModuleID) Is Nothing Then
                    MwModuleController.UpdateAdditionalModuleAttributes(objModule.ModuleID, TabId)
                End If

                ' Modules shown on all tabs already appear on the copy, so they are not cloned.
                If Not objModule.AllTabs Then
                    ' The value CloneModule returns is stored against the original module id; the
                    ' loop below passes these values to UpdateModuleLink as module ids.
                    Dim TabId2 As Integer = MwModuleController.CloneModule(objModule.ModuleID, TabInf2.TabID, settings, EditContentMode.EditModule, False, linkType)
                    ModulesUpdated.Add(objModule.ModuleID, TabId2)
                End If
            Next
            ' Rebuilds translation links among the clones. When an original module is localized
            ' from another module that was also cloned, the two clones are linked as Translate.
            ' Example: module 11 is localized from 10, and they are cloned to 51 and 50, so the
            ' call is UpdateModuleLink(50, 51, Translate). A module that is its own origin, or
            ' whose origin was not cloned, is skipped.
            For Each ModuleId As Integer In ModulesUpdated.Keys
                Dim IdOrigin As Integer = MwLinkController.GetLocalizedModuleOrigineId(ModuleId)
                If IdOrigin <> ModuleId Then
                    If ModulesUpdated.ContainsKey(IdOrigin) Then
                        MwLinkController.UpdateModuleLink(ModulesUpdated.Item(IdOrigin), ModulesUpdated.Item(ModuleId), LinkType.Translate)
                    End If
                End If
            Next

            'Replace all the old Module link by the new Module link 
            Return TabInf2.TabID
        End Function

        ''' <summary>
        ''' Deletes a tab with its workflow records and returns the id the caller should show next.
        ''' The link is read first because DeleteAdditionalTabAttributes removes it. Example:
        ''' deleting copy 57 that is linked to origin 42 returns 42, and a tab with no link returns
        ''' its own id.
        ''' </summary>
        Public Function DeleteTab(ByVal TabId As Int32, ByVal PortalId As Integer)

            Dim AttrLink As MwLinkTabsEntity = GetTabLink(TabId)
            DeleteAdditionalTabAttributes(TabId)
            Dim objTC As New DotNetNuke.Entities.Tabs.TabController

            ' The DotNetNuke tab is deleted only after its workflow records are gone.
            objTC.DeleteTab(TabId, PortalId)

            ' GetTabLink also matches a tab that is itself an origin; in that case TabIdorigin
            ' equals TabId and the same id comes back.
            If Not AttrLink Is Nothing Then
                Return AttrLink.TabIdorigin
            End If
            Return TabId
        End Function
        ' Replace the origin tab data by the data of the copy tab
        'then publish the origin tab by updating all the modules
        'it return the Id of the origin tab
        Public Function ApproveTab(ByVal CopyTabIb As Integer, ByVal PortalId As Integer) As Integer

            Dim objTC As New DotNetNuke.Entities.Tabs.TabController
            ' The link decides the path. With a link, the copy is merged into the origin and
            ' deleted, and the origin id is returned. Without one, the tab itself is published in
            ' place and its own id is returned.
            Dim AttrLink As MwLinkTabsEntity = GetTabLink(CopyTabIb)
            If Not AttrLink Is Nothing Then
                ' Both tabs are read with the cache bypassed, so the copied values come from
                ' stored data.
                Dim OriginTabInf As DotNetNuke.Entities.Tabs.TabInfo = objTC.GetTab(AttrLink.TabIdorigin, PortalId, True)
                Dim CopyTabInf As DotNetNuke.Entities.Tabs.TabInfo = objTC.GetTab(AttrLink.TabIdcopy, PortalId, True)
                ' Only the name, title, description and keywords carry over; the origin's other
                ' settings and its permissions stay as they were.
                OriginTabInf.TabName = CopyTabInf.TabName
                OriginTabInf.Title = CopyTabInf.Title
                OriginTabInf.Description = CopyTabInf.Description
                OriginTabInf.KeyWords = CopyTabInf.KeyWords

                objTC.UpdateTab(OriginTabInf)

                ' update The tab Id
                Dim modInfo As DotNetNuke.Entities.Modules.ModuleInfo = WorkflowController.ModuleController.GetModuleByDefinition(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings.PortalId, "DSTabLocalizator")
                ' Mirrors the localizer step of CopyTab in reverse: the copy's items are
                ' retargeted to the origin and updated in place rather than added.
                If Not modInfo Is Nothing Then
                    Dim moduleflow As Providers.IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(modInfo.ModuleID)
                    If moduleflow IsNot Nothing Then
                        Dim moduleController As Providers.IModuleController = moduleflow.GetModuleController(moduleflow.GetMainItemType)
                        If moduleController IsNot Nothing Then
                            Dim ItemInfoList As List(Of Object) = moduleController.GetItems(CopyTabIb)
                            If ItemInfoList.Count > 0 Then
                                For Each ItemInfo As Object In ItemInfoList
                                    ' Same late-bound TabId assignment as in CopyTab, with the
                                    ' same need for a writable TabId member.
                                    ItemInfo.TabId = OriginTabInf.TabID
                                    moduleController.UpdateItem(ItemInfo)
                                Next
                            End If
                        End If
                    End If
                End If

                'update the old modules to the new once
                MwModuleController.UpdateOriginModules(AttrLink.TabIdcopy, AttrLink.TabIdorigin)
                'delete the old modules
                DataCache.ClearModuleCache(CopyTabIb)
                DataCache.ClearModulePermissionsCache(CopyTabIb)
                ' DeleteTab removes the copy's link, categories, history, comments and module
                ' attribute rows before the DotNetNuke tab, which is why the link was read into
                ' AttrLink beforehand.
                DeleteTab(CopyTabIb, PortalId)
                ' The origin's module caches are cleared last, so it is reloaded after the module
                ' update above.
                DataCache.ClearModuleCache(AttrLink.TabIdorigin)
                DataCache.ClearModulePermissionsCache(AttrLink.TabIdorigin)

                'Attention 
                'It should delete the copy Tab

                Return AttrLink.TabIdorigin

            Else
                ' Without a link, the tab is made visible, a Published history entry is added for
                ' the current user, and the published permission set is applied.
                Dim objtabinfo As DotNetNuke.Entities.Tabs.TabInfo = objTC.GetTab(CopyTabIb, PortalId, True)
                objtabinfo.IsVisible = True
                objTC.UpdateTab(objtabinfo)

                HistoryController.AddHistory(WorkflowTarget.Pages, CopyTabIb, StatusType.Published, DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.UserID)
                ' Runs after UpdateTab and reads the tab again with the cache bypassed, so it
                ' works on the saved state.
                SetTabPublishedPermission(CopyTabIb)

                DataCache.ClearModuleCache(CopyTabIb)
                DataCache.ClearModulePermissionsCache(CopyTabIb)
                Return CopyTabIb
            End If

        End Function

        ''' <summary>
        ''' Rewrites the permission collection of a tab that is not yet saved so that it suits a
        ''' draft. It finds a submitter and an approver role, builds Edit and View entries for them
        ''' or for the current user, prunes other View entries and merges in the new ones. TabInf is
        ''' changed in place; nothing is saved here.
        ''' </summary>
        Public Sub SetTabDraftPermission(ByRef TabInf As DotNetNuke.Entities.Tabs.TabInfo)
            ' Tab-level workflow permissions are looked up with module definition -1; the
            ' module-level Submit and Aprove permissions below use the workflow module's
            ' definition id.
            Dim submip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.SubmitTab, -1)
            Dim approveip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.ApproveTab, -1)
            Dim editip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.EditTab, -1)
            Dim viewip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.ViewTab, -1)

            ' objModule is used only in the fallback below, where it must not be Nothing.
            Dim objModule As DotNetNuke.Entities.Modules.ModuleInfo = NukeHelper.ModuleController.GetModuleByDefinition(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings.PortalId, Constants.Business.ModuleWorkflowName)

            'Get the different settings 
            Dim Settings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)

            ' Holds candidate permissions, which are added to the tab only at the end, after the
            ' existing View entries are pruned.
            Dim objtabpermcollection As New DotNetNuke.Security.Permissions.TabPermissionCollection()

            ' -1 means "not found"; both roles must be found for the tab to change at all.
            Dim SubmiterRoleID As Integer = -1
            Dim ApprovRoleId As Integer = -1
            Dim SubmiterRoleName As String = String.Empty
            Dim ApprovRoleName As String = String.Empty

            'itarate all the permission 
            For Each objpermission As DotNetNuke.Security.Permissions.TabPermissionInfo In TabInf.TabPermissions

                ' Role 0 is never chosen. For each permission, only the first matching role is
                ' kept.
                If objpermission.RoleID <> 0 Then
                    If objpermission.PermissionID = submip.PermissionID And SubmiterRoleID = -1 Then
                        'Get the first role that have the permission "submit" and set it 
                        SubmiterRoleID = objpermission.RoleID
                    ElseIf objpermission.PermissionID = approveip.PermissionID And ApprovRoleId = -1 Then
                        'Get the first role that have the permission "ApproveTab" and set it 
                        ApprovRoleId = objpermission.RoleID
                    End If
                End If
            Next
            'if no drafttab and submittab permission is define for all role 
            'that mean we have to find into the modules permission 
            'to determine which role have the permission "submitter" by default
            If SubmiterRoleID = -1 And ApprovRoleId = -1 Then
                ' The fallback runs only when the tab names neither role. If it names exactly one,
                ' there is no fallback, and the check for both roles further down ends the method
                ' without changes.
                Dim submpinfo As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.Submit, objModule.ModuleDefID)
                Dim appmpinfo As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.Aprove, objModule.ModuleDefID)

                'Iterate all the module permission for set the "submit" permission by default 
                '(Get the first role having the permission set for the module)
                '(Set the approve permission for the role having it, if no approver have the permission set for the module, the submiter can approve his own page's modifications)
                For Each objModulePerm As DotNetNuke.Security.Permissions.ModulePermissionInfo In objModule.ModulePermissions
                    ' Unlike the tab scan, every non-zero role holding Submit or Aprove on the
                    ' workflow module gets a matching SubmitTab or ApproveTab candidate. Only the
                    ' first of each becomes the submitter or the approver.
                    If objModulePerm.RoleID <> 0 Then
                        'Get the first role that have the permission "submit" and set it 
                        If objModulePerm.PermissionID = submpinfo.PermissionID Then
                            If SubmiterRoleID = -1 Then
                                SubmiterRoleID = objModulePerm.RoleID
                            End If

                            Dim objnewtmpss As New DotNetNuke.Security.Permissions.TabPermissionInfo
                            objnewtmpss.TabID = TabInf.TabID
                            ' A TabPermissionID of -1 marks the entry as new.
                            objnewtmpss.TabPermissionID = -1
                            objnewtmpss.PermissionID = submip.PermissionID
                            objnewtmpss.PermissionCode = submip.PermissionCode
                            objnewtmpss.PermissionKey = submip.PermissionKey
                            objnewtmpss.PermissionName = submip.PermissionName
                            objnewtmpss.AllowAccess = True
                            objnewtmpss.RoleID = objModulePerm.RoleID
                            objnewtmpss.RoleName = objModulePerm.RoleName

                            If Not objtabpermcollection.Contains(objnewtmpss) Then
                                objtabpermcollection.Add(objnewtmpss)
                            End If
                        ElseIf objModulePerm.PermissionID = appmpinfo.PermissionID Then
                            'Get the first role that have the permission "ApproveTab" and set it 
                            If ApprovRoleId = -1 Then
                                ApprovRoleId = objModulePerm.RoleID
                            End If

                            Dim objnewtmpap As New DotNetNuke.Security.Permissions.TabPermissionInfo
                            objnewtmpap.TabID = TabInf.TabID
                            objnewtmpap.TabPermissionID = -1
                            objnewtmpap.PermissionID = approveip.PermissionID
                            objnewtmpap.PermissionCode = approveip.PermissionCode
                            objnewtmpap.PermissionKey = approveip.PermissionKey
                            objnewtmpap.PermissionName = approveip.PermissionName
                            objnewtmpap.AllowAccess = True
                            objnewtmpap.RoleID = objModulePerm.RoleID
                            objnewtmpap.RoleName = objModulePerm.RoleName
                            If Not objtabpermcollection.Contains(objnewtmpap) Then
                                objtabpermcollection.Add(objnewtmpap)
                            End If
                        End If

                    End If
                Next
            End If
            'get the editor role 
            If SubmiterRoleID <> -1 And ApprovRoleId <> -1 Then
                ' When AllEditorCanModifiy is set, Edit and View go to the submitter and approver
                ' roles; otherwise they go to the current user only.
                If Settings.ModerationSettings.AllEditorCanModifiy Then
                    'Get the Editor role if not already take
                    Dim CanEdit As Boolean = False
                    'Check that permission that should not exist yet 
                    For Each objpermission As DotNetNuke.Security.Permissions.TabPermissionInfo In TabInf.TabPermissions
                        ' An Edit and View pair is built for each existing tab permission row of
                        ' the submitter or approver role. Repeats are filtered by the Contains
                        ' check and again by the final merge.
                        If objpermission.RoleID = SubmiterRoleID OrElse objpermission.RoleID = ApprovRoleId Then
                            'editor.permission 
                            CanEdit = True
                            Dim objnewtmp As New DotNetNuke.Security.Permissions.TabPermissionInfo
                            objnewtmp.TabID = TabInf.TabID
                            objnewtmp.TabPermissionID = -1
                            objnewtmp.PermissionID = editip.PermissionID
                            objnewtmp.PermissionCode = editip.PermissionCode
                            objnewtmp.PermissionKey = editip.PermissionKey
                            objnewtmp.PermissionName = editip.PermissionName
                            objnewtmp.AllowAccess = True
                            objnewtmp.RoleID = objpermission.RoleID
                            objnewtmp.RoleName = objpermission.RoleName
                            'The permission should not exist
                            If Not objtabpermcollection.Contains(objnewtmp) Then
                                objtabpermcollection.Add(objnewtmp)
                            End If

                            'View.permission
                            objnewtmp = New DotNetNuke.Security.Permissions.TabPermissionInfo
                            objnewtmp.TabID = TabInf.TabID
                            objnewtmp.TabPermissionID = -1
                            objnewtmp.PermissionID = viewip.PermissionID
                            objnewtmp.PermissionCode = viewip.PermissionCode
                            objnewtmp.PermissionKey = viewip.PermissionKey
                            objnewtmp.PermissionName = viewip.PermissionName
                            objnewtmp.AllowAccess = True
                            objnewtmp.RoleID = objpermission.RoleID
                            objnewtmp.RoleName = objpermission.RoleName
                            'The permission should not exist
                            If Not objtabpermcollection.Contains(objnewtmp) Then
                                objtabpermcollection.Add(objnewtmp)
                            End If
                        End If
                    Next
                    ' CanEdit stays False when neither role has a permission row on the tab, as
                    ' can happen when both roles came from the module fallback. Edit and View are
                    ' then built straight from the two role ids.
                    If Not CanEdit Then
                        'CreateEditor permission and View permission
                        'edit
                        Dim objtmp As New DotNetNuke.Security.Permissions.TabPermissionInfo
                        objtmp.TabID = TabInf.TabID
                        objtmp.TabPermissionID = -1
                        objtmp.PermissionID = editip.PermissionID
                        objtmp.PermissionCode = editip.PermissionCode
                        objtmp.PermissionKey = editip.PermissionKey
                        objtmp.PermissionName = editip.PermissionName
                        objtmp.AllowAccess = True
                        objtmp.RoleID = SubmiterRoleID
                        objtmp.RoleName = SubmiterRoleName
                        'The permission should not exist
                        If Not objtabpermcollection.Contains(objtmp) Then
                            objtabpermcollection.Add(objtmp)
                        End If
                        'view
                        objtmp = New DotNetNuke.Security.Permissions.TabPermissionInfo
                        objtmp.TabID = TabInf.TabID
                        objtmp.TabPermissionID = -1
                        objtmp.PermissionID = viewip.PermissionID
                        objtmp.PermissionCode = viewip.PermissionCode
                        objtmp.PermissionKey = viewip.PermissionKey
                        objtmp.PermissionName = viewip.PermissionName
                        objtmp.AllowAccess = True
                        objtmp.RoleID = SubmiterRoleID
                        objtmp.RoleName = SubmiterRoleName
                        'The permission should not exist
                        If Not objtabpermcollection.Contains(objtmp) Then
                            objtabpermcollection.Add(objtmp)
                        End If
                        'CRERATE THE PERMISSIONS (ALL VIEWER THAN Submiter and approver)
                        'edit
                        objtmp = New DotNetNuke.Security.Permissions.TabPermissionInfo
                        objtmp.TabID = TabInf.TabID
                        objtmp.TabPermissionID = -1
                        objtmp.PermissionID = editip.PermissionID
                        objtmp.PermissionCode = editip.PermissionCode
                        objtmp.PermissionKey = editip.PermissionKey
                        objtmp.PermissionName = editip.PermissionName
                        objtmp.AllowAccess = True
                        objtmp.RoleID = ApprovRoleId
                        objtmp.RoleName = ApprovRoleName
                        'The permission should not exist
                        If Not objtabpermcollection.Contains(objtmp) Then
                            objtabpermcollection.Add(objtmp)
                        End If
                        'view
                        objtmp = New DotNetNuke.Security.Permissions.TabPermissionInfo
                        objtmp.TabID = TabInf.TabID
                        objtmp.TabPermissionID = -1
                        objtmp.PermissionID = viewip.PermissionID
                        objtmp.PermissionCode = viewip.PermissionCode
                        objtmp.PermissionKey = viewip.PermissionKey
                        objtmp.PermissionName = viewip.PermissionName
                        objtmp.AllowAccess = True
                        objtmp.RoleID = ApprovRoleId
                        objtmp.RoleName = ApprovRoleName
                        'The permission should not exist
                        If Not objtabpermcollection.Contains(objtmp) Then
                            objtabpermcollection.Add(objtmp)
                        End If
                    End If
                Else
                    'Give View and Edit permission to the current user 
                    Dim objnewtmp As New DotNetNuke.Security.Permissions.TabPermissionInfo
                    objnewtmp.TabID = TabInf.TabID
                    objnewtmp.TabPermissionID = -1
                    objnewtmp.PermissionID = editip.PermissionID
                    objnewtmp.PermissionCode = editip.PermissionCode
                    objnewtmp.PermissionKey = editip.PermissionKey
                    objnewtmp.PermissionName = editip.PermissionName
                    objnewtmp.AllowAccess = True
                    ' These entries are keyed by the current user rather than by a role, so the
                    ' final merge compares them by UserID.
                    objnewtmp.UserID = UserController.GetCurrentUserInfo.UserID
                    objnewtmp.Username = UserController.GetCurrentUserInfo.Username
                    'The permission should not exist
                    If Not objtabpermcollection.Contains(objnewtmp) Then
                        objtabpermcollection.Add(objnewtmp)
                    End If

                    'View It 
                    objnewtmp = New DotNetNuke.Security.Permissions.TabPermissionInfo
                    objnewtmp.TabID = TabInf.TabID
                    objnewtmp.TabPermissionID = -1
                    objnewtmp.PermissionID = viewip.PermissionID
                    objnewtmp.PermissionCode = viewip.PermissionCode
                    objnewtmp.PermissionKey = viewip.PermissionKey
                    objnewtmp.PermissionName = viewip.PermissionName
                    objnewtmp.AllowAccess = True
                    objnewtmp.UserID = UserController.GetCurrentUserInfo.UserID
                    objnewtmp.Username = UserController.GetCurrentUserInfo.Username
                    'The permission should not exist
                    If Not objtabpermcollection.Contains(objnewtmp) Then
                        objtabpermcollection.Add(objnewtmp)
                    End If
                End If
                'Create the excluded collection 
                Dim objTemporarypermcollection As New DotNetNuke.Security.Permissions.TabPermissionCollection()

                'Iterate all collection and remove the permission "View" for the more unauthorized view 
                For Each objpermission As DotNetNuke.Security.Permissions.TabPermissionInfo In TabInf.TabPermissions
                    ' Removes View from everyone except the current user, the submitter, the
                    ' approver and role 0. Example: View rows exist for roles -1, 0, 5 and 9, with
                    ' submitter 5 and approver 7, and none belongs to the current user; the rows
                    ' for -1 (All Users) and 9 are removed.
                    If objpermission.PermissionID = viewip.PermissionID AndAlso
                    objpermission.UserID <> UserController.GetCurrentUserInfo.UserID AndAlso
                    objpermission.RoleID <> SubmiterRoleID AndAlso
                    objpermission.RoleID <> ApprovRoleId AndAlso
                    objpermission.RoleID <> 0 Then
                        ' Removals are collected first because removing from TabInf.TabPermissions
                        ' while enumerating it would invalidate the enumeration.
                        objTemporarypermcollection.Add(objpermission)
                    End If
                Next
                For Each objpermission As DotNetNuke.Security.Permissions.TabPermissionInfo In objTemporarypermcollection
                    'The permission should not exist
                    TabInf.TabPermissions.Remove(objpermission)
                Next
                'Add the permission to the Tab 
                If objtabpermcollection.Count > 0 Then
                    For Each objpermission As DotNetNuke.Security.Permissions.TabPermissionInfo In objtabpermcollection
                        'The permission should not exist
                        Dim deny As Boolean = False
                        'Check that permission that should not exist yet 
                        For Each objpermission2 As DotNetNuke.Security.Permissions.TabPermissionInfo In TabInf.TabPermissions
                            ' A candidate is skipped when the tab already holds the same
                            ' permission for the same role or the same user. The -1 tests stop two
                            ' entries from matching only because both lack a role or a user.
                            If objpermission.PermissionID = objpermission2.PermissionID Then
                                If (objpermission.RoleID = objpermission2.RoleID AndAlso objpermission.RoleID <> -1) OrElse (objpermission.UserID = objpermission2.UserID AndAlso objpermission.UserID <> -1) Then
                                    deny = True
                                End If
                            End If
                        Next
                        If Not deny Then
                            ' Additions go into TabInf's own collection; in CopyTab, AddTab runs
                            ' afterwards on this same object.
                            TabInf.TabPermissions.Add(objpermission)
                        End If
                    Next
                End If


            End If
        End Sub

        ''' <summary>
        ''' Applies published permissions to a saved tab. It finds the submitter and approver roles
        ''' as the draft step does, deletes the Edit and View entries the draft gave to users and to
        ''' those roles, and grants View to All Users. Unlike the draft step, it writes straight to
        ''' the database.
        ''' </summary>
        Public Sub SetTabPublishedPermission(ByVal TabId As Integer)
            Dim objTc As New DotNetNuke.Entities.Tabs.TabController
            ' The tab is read with the cache bypassed, so permissions written for the draft are
            ' seen.
            Dim tabinfo As DotNetNuke.Entities.Tabs.TabInfo = objTc.GetTab(TabId, DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings.PortalId, True)

            ' This collection is only read; all changes go to the database through
            ' TabPermissionController.
            Dim objtabpermcollection As DotNetNuke.Security.Permissions.TabPermissionCollection = tabinfo.TabPermissions

            Dim submip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.SubmitTab, -1)
            Dim approveip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.ApproveTab, -1)
            Dim editip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.EditTab, -1)
            Dim viewip As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.ViewTab, -1)

            Dim objModule As DotNetNuke.Entities.Modules.ModuleInfo = NukeHelper.ModuleController.GetModuleByDefinition(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings.PortalId, Constants.Business.ModuleWorkflowName)

            'Get The different settings
            Dim Settings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)

            Dim SubmiterRoleID As Integer = -1
            Dim ApprovRoleId As Integer = -1
            'itarate all the permission 
            For Each objpermission As DotNetNuke.Security.Permissions.TabPermissionInfo In objtabpermcollection
                ' Same first-match role discovery as in SetTabDraftPermission, but the module
                ' fallback here only picks the roles and adds no permissions.
                If objpermission.RoleID <> 0 Then
                    If objpermission.PermissionID = submip.PermissionID And SubmiterRoleID = -1 Then
                        'Get the first role that have the permission "submit" and set it 
                        SubmiterRoleID = objpermission.RoleID
                    ElseIf objpermission.PermissionID = approveip.PermissionID And ApprovRoleId = -1 Then
                        'Get the first role that have the permission "ApproveTab" and set it 
                        ApprovRoleId = objpermission.RoleID
                    End If
                End If
            Next

            'if no drafttab and submittab permission are define for all role 
            'that mean we have to find into the modules permission wich role have the permission "submitter" by default
            If SubmiterRoleID = -1 And ApprovRoleId = -1 Then
                Dim submpinfo As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.Submit, objModule.ModuleDefID)
                Dim appmpinfo As DotNetNuke.Security.Permissions.PermissionInfo = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.Aprove, objModule.ModuleDefID)

                'Iterate all the module permission for set the "submit" permission by default 
                For Each objModulePerm As DotNetNuke.Security.Permissions.ModulePermissionInfo In objModule.ModulePermissions
                    If objModulePerm.RoleID <> 0 Then
                        'Get the first role that have the permission "submit" and set it 
                        If objModulePerm.PermissionID = submpinfo.PermissionID And SubmiterRoleID = -1 Then
                            SubmiterRoleID = objModulePerm.RoleID
                        ElseIf objModulePerm.PermissionID = appmpinfo.PermissionID And ApprovRoleId = -1 Then
                            'Get the first role that have the permission "ApproveTab" and set it 
                            ApprovRoleId = objModulePerm.RoleID
                        End If
                    End If
                Next
            End If


            'get the editor role 
            If SubmiterRoleID <> -1 And ApprovRoleId <> -1 Then
                ' Nothing changes unless both roles are known.
                Dim objTPC As New DotNetNuke.Security.Permissions.TabPermissionController
                'Check that permission contains into the collection

                For Each tpi As DotNetNuke.Security.Permissions.TabPermissionInfo In objtabpermcollection
                    ' Deletes, by stored id, every Edit or View entry that belongs to a user or to
                    ' the submitter or approver role. Example: draft entries give Edit and View to
                    ' user 12 and to role 5, so all four are deleted. The enumerated collection
                    ' itself is not modified, so the deletions do not disturb the loop.
                    If (tpi.PermissionID = editip.PermissionID OrElse tpi.PermissionID = viewip.PermissionID) AndAlso
                        (tpi.UserID <> -1 Or tpi.RoleID = SubmiterRoleID Or tpi.RoleID = ApprovRoleId) Then
                        objTPC.DeleteTabPermission(tpi.TabPermissionID)
                    End If
                Next
                '(ALL VIEWER THAN Submiter and approver)

                Dim objnewpts As New DotNetNuke.Security.Permissions.TabPermissionInfo
                ' View for All Users is added back, so the published page is visible again. The
                ' Edit entries deleted above for the submitter, the approver and users are not
                ' restored.
                objnewpts.TabID = TabId
                objnewpts.TabPermissionID = -1
                objnewpts.PermissionID = viewip.PermissionID
                objnewpts.PermissionCode = viewip.PermissionCode
                objnewpts.PermissionKey = viewip.PermissionKey
                objnewpts.PermissionName = viewip.PermissionName
                objnewpts.AllowAccess = True
                objnewpts.RoleID = DotNetNuke.Common.Globals.glbRoleAllUsers
                objnewpts.RoleName = DotNetNuke.Common.Globals.glbRoleAllUsersName
                ' The portal's tab permission cache is cleared right after this, so the next read
                ' reflects both the deletions and this addition.
                objTPC.AddTabPermission(objnewpts)

                'Clear all the cache 
                DataCache.ClearTabPermissionsCache(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings.PortalId)

            End If
        End Sub
#End Region

    End Module
End Namespace
