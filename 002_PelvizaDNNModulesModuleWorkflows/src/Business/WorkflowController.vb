' Runs a content-approval workflow for DotNetNuke modules and pages. The definition IDs of the
' wrapper, content-list and workflow modules are looked up by name once and cached in module-level
' fields, and IsWorkflowModule compares definitions against them. Wrapping an existing module goes
' through WrapExistingModule, SetWrappedModule and SetWrapModuleDef: these store wrapper settings
' and a history entry, then swap the module's definition to the wrapper. ProcessWorkflowEvent maps
' a user action to a transition and hands it to the module or page handler. The handler reads the
' last history status to decide whether to clone a draft, record history, merge the draft into its
' origin (IntegrateModule) or delete it (DisIntegrateModule). ProcessWorkflowEvent then returns
' localized result messages and sends notifications.
Imports System.Web
Imports Pelviza.DNN.Modules.ModuleWorkflows.Data
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Services
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.ServiceLocations
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Settings
Imports Pelviza.Services
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Definitions
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security.Permissions
Imports DotNetNuke.Services.Log.EventLog
Imports DotNetNuke.UI.Skins.Controls.ModuleMessage

Namespace Business

    ''' <summary>
    ''' Because this is a VB Module, every member is shared, so the cached definition IDs and the
    ''' desktop-module dictionary are process-wide and serve every portal and request.
    ''' </summary>
    Public Module WorkflowController


#Region "Shared properties"

        ''' <summary>
        ''' Shared controller instances are used by SetWrapModuleDef and SetWrappedModule; most
        ''' other methods create their own local controllers instead.
        ''' </summary>
        Public ReadOnly ModuleController As New ModuleController
        Public ReadOnly ModuleControlController As New ModuleControlController
        Public ReadOnly ModuleDefController As New ModuleDefinitionController

        ''' <summary>
        ''' A value of -1 means the ID has not been resolved yet. If the lookup itself returns -1,
        ''' because no desktop module has that name, the lookup is repeated on every access.
        ''' </summary>
        Private _ModuleWrapperDefId As Integer = -1
        Private _ModuleContentListDefId As Integer = -1
        Private _ModuleWorkflowDefId As Integer = -1
        ''' <summary>
        ''' Maps a module definition ID to its desktop module and is guarded by SyncLock in
        ''' GetDesktopModuleByModuleDefId. Failed lookups are not stored, so they are retried on the
        ''' next call.
        ''' </summary>
        Private _DesktopModulesByModuleDefId As New Dictionary(Of Integer, DesktopModuleInfo)

        ''' <summary>
        ''' Wrapper Module DefinitionID
        ''' </summary>
        Public ReadOnly Property ModuleWrapperDefId() As Integer
            Get
                ' The first read resolves the ID from the wrapper's desktop module name; later
                ' reads return the cached field.
                If _ModuleWrapperDefId = -1 Then
                    _ModuleWrapperDefId = GetModuleDefIdByModuleName(Constants.Business.WrapperModuleName)
                End If
                Return _ModuleWrapperDefId
            End Get
        End Property

        ''' <summary>
        ''' Content List Module DefinitionID
        ''' </summary>
        Public ReadOnly Property ModuleContentListDefId() As Integer
            Get
                ' Resolved lazily on first read, like the wrapper ID, using the content list
                ' module name.
                If _ModuleContentListDefId = -1 Then
                    _ModuleContentListDefId = GetModuleDefIdByModuleName(Constants.Business.ContentListModuleName)
                End If
                Return _ModuleContentListDefId
            End Get
        End Property

        ''' <summary>
        ''' Workflow Module DefinitionID
        ''' </summary>
        Public ReadOnly Property ModuleWorkflowDefId() As Integer
            Get
                ' Resolved lazily on first read using the workflow module name, and then reused.
                If _ModuleWorkflowDefId = -1 Then
                    _ModuleWorkflowDefId = GetModuleDefIdByModuleName(Constants.Business.ModuleWorkflowName)
                End If
                Return _ModuleWorkflowDefId
            End Get
        End Property

        ''' <summary>
        ''' Resolves the definition, then its DesktopModuleID, then the desktop module, and caches
        ''' the result. Returns Nothing when either the definition or the desktop module cannot be
        ''' found.
        ''' </summary>
        Public Function GetDesktopModuleByModuleDefId(moduleDefid As Integer) As DesktopModuleInfo
            ' The lock spans both the check and the insert, so concurrent requests never write to
            ' the Dictionary at the same time.
            SyncLock _DesktopModulesByModuleDefId
            If Not _DesktopModulesByModuleDefId.ContainsKey(moduleDefid) Then
                Dim mdc = New ModuleDefinitionController()
                Dim dmc = New DesktopModuleController()
                Dim modDef = mdc.GetModuleDefinition(moduleDefid)
                If modDef IsNot Nothing Then
                    Dim desktopMod = dmc.GetDesktopModule(modDef.DesktopModuleID)
                    If desktopMod IsNot Nothing Then
                        _DesktopModulesByModuleDefId(moduleDefid) = desktopMod
                    End If
                End If
            End If
            ' The key is checked again because the load above stores nothing when a lookup fails.
            If _DesktopModulesByModuleDefId.ContainsKey(moduleDefid) Then
                Return _DesktopModulesByModuleDefId(moduleDefid)
            Else
                Return Nothing
            End If
            End SyncLock
        End Function

        ''' <summary>
        ''' Delegates to ModuleFlowFactory. SetWrapModuleDef likewise refuses any definition for
        ''' which the factory has no module flow.
        ''' </summary>
        Public Function IsSupportedDesktopModule(dmid As Integer) As Boolean
            Return ModuleFlowFactory.IsSupportedDesktopModule(dmid)
        End Function

        ''' <summary>
        ''' Same check as above, keyed by module definition ID instead of desktop module ID.
        ''' </summary>
        Public Function IsSupportedModuleDef(moddefid As Integer) As Boolean
            Return ModuleFlowFactory.IsSupportedModuleDef(moddefid)
        End Function

        ''' <summary>
        ''' Finds the desktop module by name and returns the ModuleDefID of the first entry in its
        ''' definition list. Any further definitions of that desktop module are ignored. Returns -1
        ''' when no desktop module has that name.
        ''' </summary>
        Public Function GetModuleDefIdByModuleName(moduleName As String) As Integer

            Dim result As Integer = -1

            Dim _desktopModuleController As New DesktopModuleController
            Dim _moduleDefController As New ModuleDefinitionController
            Dim desktopMod = _desktopModuleController.GetDesktopModuleByModuleName(moduleName)
            If desktopMod IsNot Nothing Then
                Dim moduleDefs = _moduleDefController.GetModuleDefinitions(desktopMod.DesktopModuleID)
                Dim moduleDef = DirectCast(moduleDefs(0), ModuleDefinitionInfo)
                If moduleDef IsNot Nothing Then
                    result = moduleDef.ModuleDefID
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' True when the definition is the wrapper, content-list or workflow definition. For
        ''' example, if a module's ModuleDefID equals ModuleWrapperDefId, WrapExistingModule skips
        ''' it, so a module is never wrapped twice.
        ''' </summary>
        Public Function IsWorkflowModule(moduleDefId As Integer) As Boolean
            Return (moduleDefId = ModuleWrapperDefId OrElse moduleDefId = ModuleContentListDefId OrElse _
                        moduleDefId = ModuleWorkflowDefId)
        End Function


        ''' <summary>
        ''' Returns every wrapper-module instance in the portal. When targetModuleId is not -1, it
        ''' keeps only the wrappers whose WrapperSettings.WorkflowModuleId equals targetModuleId;
        ''' this costs one settings read per wrapper.
        ''' </summary>
        Public Function GetWrappedModules(portalId As Integer, Optional ByVal targetModuleId As Integer = -1) As List(Of ModuleInfo)

            Dim _moduleController As New ModuleController
            Dim _moduleIds = _moduleController.GetModulesByDefinition(portalId, Constants.Business.WrapperModuleName)
            ' GetModulesByDefinition returns an untyped ArrayList; ToArray with
            ' GetType(ModuleInfo) yields a typed array that seeds the generic list.
            Dim _modules As New List(Of ModuleInfo)(DirectCast(_moduleIds.ToArray(GetType(ModuleInfo)), ModuleInfo()))
            If targetModuleId <> -1 Then
                Dim filtered As New List(Of ModuleInfo)
                For Each _module As ModuleInfo In _modules
                    Dim settings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, _module.ModuleID)
                    If settings.WorkflowModuleId = targetModuleId Then filtered.Add(_module)
                Next
                _modules = filtered
            End If
            Return _modules

        End Function


        ''' <summary>
        ''' Creates one new module on the tab for each definition of the desktop module, copies
        ''' permissions from sourceWorkflowModule and logs each creation. Returns the ID from the
        ''' last AddModule call. If the desktop module has no definitions, the loop does not run and
        ''' the result stays at the Integer default of 0.
        ''' </summary>
        Public Function AddNewModule(sourceWorkflowModule As ModuleInfo, tabid As Integer, title As String, desktopModuleId As Integer) As Integer
            Dim _moduleContControler As New ModuleController
            Dim _moduleDefController As New ModuleDefinitionController
            Dim _eventLog As New EventLogController
            Dim uid As Integer = -1
            ' Anonymous requests are logged with user ID -1.
            If HttpContext.Current.Request.IsAuthenticated Then
                Dim user = UserController.GetCurrentUserInfo
                uid = user.UserID
            End If

            Dim moduleDefs = _moduleDefController.GetModuleDefinitions(desktopModuleId)

            Dim result As Integer
            For moduleDefIndex As Integer = 0 To moduleDefs.Count - 1
                Dim _moduleDef As ModuleDefinitionInfo = DirectCast(moduleDefs(moduleDefIndex), ModuleDefinitionInfo)
                Dim _module As New ModuleInfo
                _module.Initialize(NukeHelper.PortalSettings.PortalId)
                _module.PortalID = NukeHelper.PortalSettings.PortalId
                _module.TabID = tabid
                ' An empty title falls back to each definition's friendly name, so a desktop
                ' module with several definitions gets distinctly titled modules.
                If title = "" Then
                    _module.ModuleTitle = _moduleDef.FriendlyName
                Else
                    _module.ModuleTitle = title
                End If
                _module.Alignment = "left"
                _module.ModuleDefID = _moduleDef.ModuleDefID
                ' A definition's cache time is used only when it is positive; otherwise the value
                ' set by Initialize stays.
                If _moduleDef.DefaultCacheTime > 0 Then
                    _module.CacheTime = _moduleDef.DefaultCacheTime
                End If
                _module.AllTabs = False
                _module.Visibility = DotNetNuke.Entities.Modules.VisibilityState.Maximized
                ' View-permission inheritance follows the source. CopyModulePermissions stamps
                ' every permission with targetModule.ModuleID, so it must run after AddModule has
                ' assigned that ID.
                _module.InheritViewPermissions = sourceWorkflowModule.InheritViewPermissions
                'Add module
                result = _moduleContControler.AddModule(_module)
                'Copy Module Permissions
                CopyModulePermissions(sourceWorkflowModule, _module)
                ' The log entry is written after the permission copy, so the logged module already
                ' carries its new permission collection.
                _eventLog.AddLog(_module, NukeHelper.PortalSettings, uid, "", EventLogController.EventLogType.MODULE_CREATED)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Copies every permission of the source module on its tab onto the target module.
        ''' Permissions whose key matches the Approve or Submit workflow permission are repointed to
        ''' that permission's PermissionID and ModuleDefID. The target's collection is replaced and
        ''' saved with UpdateModule.
        ''' </summary>
        Public Sub CopyModulePermissions(sourceModule As ModuleInfo, ByRef targetModule As ModuleInfo)
            Dim permissionController As New ModulePermissionController()
            Dim desktopcontrol As New DesktopModuleController()
            Dim definitionController As New ModuleDefinitionController()

            'Update Module Content Permissions
            Dim _permissionControler As New PermissionController()
            ' Either lookup may return Nothing. In that case permissions with that key are copied
            ' without remapping.
            Dim workflowPermissionAprove = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.Aprove, -1)
            Dim workflowPermissionSubmit = WorkFlowPermissions.PermissionInfo(WorkFlowPermission.Submit, -1)
            Dim mPerms As New ModulePermissionCollection
            ' Each permission returned for the source module and tab is edited and then added to a
            ' fresh collection.
            For Each p As ModulePermissionInfo In permissionController.GetModulePermissionsCollectionByModuleID(sourceModule.ModuleID, sourceModule.TabID)
                If workflowPermissionAprove IsNot Nothing Then
                    If p.PermissionKey = workflowPermissionAprove.PermissionKey Then
                        p.PermissionID = workflowPermissionAprove.PermissionID
                        p.ModuleDefID = workflowPermissionAprove.ModuleDefID
                    End If
                End If
                If workflowPermissionSubmit IsNot Nothing Then
                    If p.PermissionKey = workflowPermissionSubmit.PermissionKey Then
                        p.PermissionID = workflowPermissionSubmit.PermissionID
                        p.ModuleDefID = workflowPermissionSubmit.ModuleDefID
                    End If
                End If
                ' ModuleID is rewritten for every permission, whatever its key, so the whole
                ' collection belongs to the target.
                p.ModuleID = targetModule.ModuleID
                mPerms.Add(p)
            Next
            ' The assignment replaces any permissions the target had, and the UpdateModule call
            ' below persists them.
            targetModule.ModulePermissions = mPerms

            Dim _moduleController As New ModuleController
            _moduleController.UpdateModule(targetModule)
        End Sub

        ''' <summary>
        ''' Wraps a module in the workflow unless it does not exist or already uses a workflow
        ''' definition. setDraft chooses Draft or Published as the initial status, and a non-empty
        ''' locale marks the wrapper settings as localized. SetWrappedModule's result is not
        ''' checked, so MODULE_UPDATED is logged whenever the module qualifies.
        ''' </summary>
        Public Sub WrapExistingModule(moduleId As Integer, workflowModuleId As Integer, setDraft As Boolean, Optional locale As String = "")

            Dim _moduleController As New ModuleController
            Dim _eventLog As New EventLogController
            Dim uid As Integer = -1
            If HttpContext.Current.Request.IsAuthenticated Then
                Dim user = UserController.GetCurrentUserInfo
                uid = user.UserID
            End If
            Dim _module = _moduleController.GetModule(moduleId, -1, False)
            If _module IsNot Nothing AndAlso Not IsWorkflowModule(_module.ModuleDefID) Then
                SetWrappedModule(DotNetNuke.Common.Globals.GetPortalSettings().PortalId, moduleId, workflowModuleId, setDraft, locale)
                _eventLog.AddLog(_module, DotNetNuke.Common.Globals.GetPortalSettings(), uid, "", EventLogController.EventLogType.MODULE_UPDATED)
            End If
        End Sub

        ''' <summary>
        ''' Keeps the module's own ID and changes only TabID before AddModule, so the existing
        ''' module is added with the new tab. Nothing happens when the module is not found.
        ''' </summary>
        Public Sub AddExistingModule(moduleId As Integer, newTabId As Integer)
            Dim _owner = New ModuleController
            Dim _module = _owner.GetModule(moduleId, -1, False)
            If _module IsNot Nothing Then
                _module.TabID = newTabId
                _owner.AddModule(_module)
            End If
        End Sub

        ''' <summary>
        ''' Fills the fields of a new content record, then delegates to UpdateWrapperContent. A
        ''' fresh record therefore has LastUpdateID equal to AuthorID and LastUpdate close to
        ''' CreatedDate. user is dereferenced directly here, so it must not be Nothing, unlike in
        ''' UpdateWrapperContent.
        ''' </summary>
        Public Sub InitWrapperContent(ByRef content As ContentInfo, moduleId As Integer, user As UserInfo, Optional status As StatusType = StatusType.Published)
            content.ModuleID = moduleId
            content.AuthorID = user.UserID
            content.AuthorUserName = user.Username
            content.CreatedDate = Now
            UpdateWrapperContent(content, moduleId, user, status)
        End Sub
        ''' <summary>
        ''' Copies only the last updater's ID and name. When IntegrateModule merges a draft, the
        ''' origin keeps its own author, creation date and version but records who changed the draft
        ''' last.
        ''' </summary>
        Public Sub IntegrateWrapperContent(ByRef targetContent As ContentInfo, sourceContent As ContentInfo)
            targetContent.LastUpdateID = sourceContent.LastUpdateID
            targetContent.LastUpdateUserName = sourceContent.LastUpdateUserName
        End Sub

        ''' <summary>
        ''' Status and LastUpdate are always set. The updater fields are set only when user is
        ''' given, and ApproverID only when aproverId is not -1, so the default leaves an existing
        ''' approver untouched.
        ''' </summary>
        Public Sub UpdateWrapperContent(ByRef content As ContentInfo, moduleId As Integer, user As UserInfo, status As StatusType, Optional aproverId As Integer = -1)
            content.ModuleID = moduleId
            content.Status = status
            If user IsNot Nothing Then
                content.LastUpdateID = user.UserID
                content.LastUpdateUserName = user.Username
            End If
            content.LastUpdate = Now
            If aproverId <> -1 Then
                content.ApproverID = aproverId
            End If
        End Sub

        ''' <summary>
        ''' Maps the action to a transition and a notification target, and adjusts version numbers
        ''' for Submit and Aprove on workflow-linked modules. It then dispatches to the module or
        ''' page handler and builds a dictionary keyed by localized message text with its display
        ''' type. Notifications are sent when the portal's notification type is not None, and their
        ''' error messages are merged into the result.
        ''' </summary>
        Public Function ProcessWorkflowEvent(ByVal wEvent As WorkflowEventArgs, ByVal moduleId As Integer, tabid As Integer, ByVal resourceFile As String, ByVal wrapperSettings As WrapperSettings, ByVal user As UserInfo, Optional listContentIds As List(Of Integer) = Nothing) As Dictionary(Of String, ModuleMessageType)
            Dim result As New Dictionary(Of String, ModuleMessageType)
            Dim cultureName As String = ""
            ' SelectedLocale is used only in Localized mode. A non-empty cultureName is passed to
            ' the module transition and also selects the localize success message below.
            If wEvent.LocalizationMode = LocalizationMode.Localized Then
                cultureName = wEvent.SelectedLocale
            End If


            'convert event action to transition action
            '!!! Warning for now dyn page localization is done with regular work flow actions (so same transitions)
            Dim trAction As WorkflowTransition = WorkflowTransition.Change
            Dim targetNotificationType As NotificationTarget = NotificationTarget.None
            ' Actions not listed here keep the Change transition and NotificationTarget.None,
            ' which means nobody is notified.
            Select Case wEvent.Action
                Case WorkflowAction.Localize
                    trAction = WorkflowTransition.Localize
                    targetNotificationType = NotificationTarget.Moderators
                Case WorkflowAction.Change
                    trAction = WorkflowTransition.Change
                    targetNotificationType = NotificationTarget.Moderators
                Case WorkflowAction.Submit
                    trAction = WorkflowTransition.Submit
                    ' Version bumps apply only to a module whose link is a workflow link, that is,
                    ' a draft clone of a published module.
                    If wEvent.WorkflowTarget = WorkflowTarget.Modules Then
                        Dim moduleLink = MwLinkController.GetModuleLinkCopy(moduleId)
                        If moduleLink IsNot Nothing AndAlso moduleLink.LinkTypeID = LinkType.WorkFlow Then

                            'we need to propagate the version if necessary
                            If wEvent.Version = Constants.Business.VersionTransition.Major Then
                                Dim newVersion = New Version(wrapperSettings.WrapperContent.Version)
                                newVersion = New Version(newVersion.Major + 1, 0)
                                wrapperSettings.WrapperContent.Version = newVersion.ToString(2)
                            Else
                                Dim newVersion = New Version(wrapperSettings.WrapperContent.Version)
                                newVersion = New Version(newVersion.Major, newVersion.Minor + 1)
                                wrapperSettings.WrapperContent.Version = newVersion.ToString(2)
                            End If

                            ' Saved at once. The Submit transition later saves the same settings
                            ' object again with the AwaitingApproval status.
                            SettingsController.SetModuleSettings(SettingsScope.ModuleSettings, moduleId, wrapperSettings)
                        End If
                    End If
                    targetNotificationType = NotificationTarget.Moderators
                Case WorkflowAction.Cancel
                    trAction = WorkflowTransition.Cancel
                    targetNotificationType = NotificationTarget.Moderators
                Case WorkflowAction.Aprove
                    trAction = WorkflowTransition.Aprove
                    targetNotificationType = NotificationTarget.Publisher
                    If wEvent.WorkflowTarget = WorkflowTarget.Modules Then
                        'we need to propagate the version if necessary
                        Dim moduleLink = MwLinkController.GetModuleLinkCopy(moduleId)
                        If moduleLink IsNot Nothing AndAlso moduleLink.LinkTypeID = LinkType.WorkFlow Then
                            'used to update the published version number.
                            Dim originContentSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleLink.ModuleIDOrigin)
                            originContentSettings.WrapperContent.Version = wrapperSettings.WrapperContent.Version
                            SettingsController.SetModuleSettings(SettingsScope.ModuleSettings, moduleLink.ModuleIDOrigin, originContentSettings)
                        End If
                    End If
                Case WorkflowAction.Reject
                    ' Reject reuses the Change transition. From AwaitingApproval this adds a Draft
                    ' history entry, which returns the item to editing, and the publisher is
                    ' notified.
                    trAction = WorkflowTransition.Change
                    targetNotificationType = NotificationTarget.Publisher
            End Select


            Dim newMessage As String = ""
            Dim message As String = ""

            Dim success As Boolean
            ' A target other than Modules or Pages leaves success False and produces the failure
            ' message.
            If wEvent.WorkflowTarget = WorkflowTarget.Modules Then
                success = ProcessWorkflowModuleTransition(trAction, wEvent.EditMode, moduleId, wrapperSettings, user, listContentIds, wEvent.Comment, cultureName)
            ElseIf wEvent.WorkflowTarget = WorkflowTarget.Pages Then
                success = ProcessWorkflowTabTransition(trAction, wEvent.EditMode, tabid, user, wEvent.Comment)
            End If

            If success Then
                ' All successful localizations share one message key, whatever the action or
                ' target.
                If Not String.IsNullOrEmpty(cultureName) Then
                    newMessage = "Message.SuccessLocalize"
                Else
                    If wEvent.WorkflowTarget = WorkflowTarget.Modules Then
                        ' The key is built from the enum name. For example, Submit on a module
                        ' gives "Message.SuccessSubmit", and on a page "Message.SuccessTabSubmit".
                        newMessage = "Message.Success" & wEvent.Action.ToString
                    ElseIf wEvent.WorkflowTarget = WorkflowTarget.Pages Then
                        newMessage = "Message.SuccessTab" & wEvent.Action.ToString
                    End If
                End If
                ' When the resource has no string for the key, message stays empty and that empty
                ' text becomes the dictionary key.
                If Localization.GetString(newMessage, resourceFile) IsNot Nothing Then
                    message = Localization.GetString(newMessage, resourceFile)
                End If
                ' The dictionary is empty at this point, so this Add cannot collide. Later
                ' additions check ContainsKey because Add throws on duplicate keys.
                result.Add(message, ModuleMessageType.GreenSuccess)
            Else
                newMessage = "Message.Failure" & wEvent.Action.ToString
                ' The failure key follows the same pattern, for example "Message.FailureAprove".
                message = Localization.GetString(newMessage, resourceFile)
                result.Add(message, ModuleMessageType.RedError)
            End If

            'Send Notification
            Dim workflowModule = NukeHelper.ModuleController.GetModuleByDefinition(PortalController.GetCurrentPortalSettings.PortalId, Constants.Business.ModuleWorkflowName)
            ' Whether to notify is decided by the portal-level workflow settings, not the
            ' module's.
            Dim workflowSettings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
            If workflowSettings.ModerationSettings.NotificationType <> NotificationType.None Then
                ' Only module events pass their wrapper content to the notification; page events
                ' pass Nothing.
                Dim Notif As New NotificationHelper(tabid, moduleId, resourceFile)
                Dim content As ContentInfo = Nothing
                If wEvent.WorkflowTarget = WorkflowTarget.Modules Then
                    content = wrapperSettings.WrapperContent
                End If

                Dim errorMessages = Notif.Notify(wEvent.Action, targetNotificationType, wEvent.Comment, user, content)
                ' Notification errors whose text is already in the result are skipped, so Add
                ' cannot throw.
                For Each ErrMessage In errorMessages.Keys
                    If Not result.ContainsKey(ErrMessage) Then
                        result.Add(ErrMessage, errorMessages(ErrMessage))
                    End If
                Next
            End If

            Return result
        End Function

        ''' <summary>
        ''' Applies one transition to a module and chooses the work from the status of its last
        ''' history entry. If the current status does not allow the transition, nothing is written.
        ''' Every path reaches Return True, so the caller's success flag is True for each
        ''' transition.
        ''' </summary>
        Public Function ProcessWorkflowModuleTransition(ByVal wTransition As WorkflowTransition, ByVal editMode As EditContentMode, ByVal moduleId As Integer, ByVal wrapperSettings As WrapperSettings, ByVal user As UserInfo, Optional ByVal listContentIds As List(Of Integer) = Nothing, Optional ByVal newComment As CommentInfo = Nothing, Optional ByVal locale As String = "") As Boolean

            'Retrieve current state
            Dim workflowLink = MwLinkController.GetModuleLinkCopy(moduleId)
            ' With no stored link, the module acts as its own origin under a workflow link.
            ' Comments go to moduleId, and an Aprove reaches IntegrateModule, which finds no link
            ' and does nothing.
            If workflowLink Is Nothing Then
                workflowLink = New MwLinkModulesEntity
                workflowLink.LinkTypeID = LinkType.WorkFlow
                workflowLink.ModuleIDOrigin = moduleId
            End If

            ' Its StatusID drives every case below.
            Dim lastAction = HistoryController.GetLastAction(WorkflowTarget.Modules, moduleId, CType(-1, StatusType))

            Select Case wTransition

                ' Localize clones the module regardless of status. The clone gets copied settings
                ' marked as localized with the locale, Draft content and history, and a Translate
                ' link from the localized origin.
                Case WorkflowTransition.Localize

                    Dim targetModuleId As Integer
                    Dim transition As LinkType = LinkType.Translate
                    Dim targetTabId = MwModuleController.GetTabIdByModuleId(moduleId)

                    targetModuleId = MwModuleController.CloneModule(moduleId, CInt(targetTabId), wrapperSettings, editMode, True, (-1))

                    ' The target settings start from a reflection clone of the source settings and
                    ' are then pointed at the new module.
                    Dim wrapperSettingsTarget = CType(ReflectionHelper.CloneObject(wrapperSettings), WrapperSettings)
                    wrapperSettingsTarget.WrapperContent.ModuleID = targetModuleId
                    wrapperSettingsTarget.EditContentMode = editMode
                    InitWrapperContent(wrapperSettingsTarget.WrapperContent, targetModuleId, user, StatusType.Draft)

                    Dim originModuleId = moduleId
                    wrapperSettingsTarget.IsLocalized = True
                    wrapperSettingsTarget.LocaleCode = locale
                    ' The link origin comes from GetLocalizedModuleOrigineId, not from moduleId,
                    ' so the Translate link is recorded against that module.
                    originModuleId = MwLinkController.GetLocalizedModuleOrigineId(moduleId)

                    SettingsController.SetModuleSettings(SettingsScope.ModuleSettings, targetModuleId, wrapperSettingsTarget)
                    HistoryController.AddHistory(WorkflowTarget.Modules, targetModuleId, StatusType.Draft, user.UserID)
                    MwLinkController.UpdateModuleLink(originModuleId, targetModuleId, transition)
                    If newComment IsNot Nothing AndAlso newComment.Comment <> "" Then
                        CommentController.AddComment(WorkflowTarget.Modules, moduleId, newComment)
                    End If

                ' From AwaitingApproval, Rejected or Canceled, the same module returns to Draft.
                ' From Published or HistoryViewed, a new draft clone is created and linked. Any
                ' other status, such as Draft, changes nothing.
                Case WorkflowTransition.Change
                    Select Case lastAction.StatusID
                        Case StatusType.AwaitingApproval, StatusType.Rejected, StatusType.Canceled
                            If newComment IsNot Nothing AndAlso newComment.Comment <> "" Then
                                CommentController.AddComment(WorkflowTarget.Modules, workflowLink.ModuleIDOrigin, newComment)
                            End If
                            HistoryController.AddHistory(WorkflowTarget.Modules, moduleId, StatusType.Draft, user.UserID)
                        Case StatusType.Published, StatusType.HistoryViewed
                            ' A non-empty locale switches the link type to Translate and resolves
                            ' the localized origin, as in Localize.
                            Dim transition = LinkType.WorkFlow
                            Dim targetTabId = MwModuleController.GetTabIdByModuleId(moduleId)

                            Dim targetModuleId As Integer = MwModuleController.CloneModule(moduleId, CInt(targetTabId), wrapperSettings, editMode, True, (-1))

                            Dim wrapperSettingsTarget = CType(ReflectionHelper.CloneObject(wrapperSettings), WrapperSettings)
                            wrapperSettingsTarget.WrapperContent.ModuleID = targetModuleId
                            wrapperSettingsTarget.EditContentMode = editMode
                            InitWrapperContent(wrapperSettingsTarget.WrapperContent, targetModuleId, user, StatusType.Draft)

                            Dim originModuleId = moduleId
                            If (locale <> "") Then
                                wrapperSettingsTarget.IsLocalized = True
                                wrapperSettingsTarget.LocaleCode = locale
                                transition = LinkType.Translate
                                originModuleId = MwLinkController.GetLocalizedModuleOrigineId(moduleId)
                            End If

                            SettingsController.SetModuleSettings(SettingsScope.ModuleSettings, targetModuleId, wrapperSettingsTarget)
                            HistoryController.AddHistory(WorkflowTarget.Modules, targetModuleId, StatusType.Draft, user.UserID)
                            MwLinkController.UpdateModuleLink(originModuleId, targetModuleId, transition)
                            If newComment IsNot Nothing AndAlso newComment.Comment <> "" Then
                                CommentController.AddComment(WorkflowTarget.Modules, moduleId, newComment)
                            End If
                    End Select

                Case WorkflowTransition.Submit
                    ' Submit is allowed only from Draft or Rejected. The content status, the saved
                    ' settings and the history all move to AwaitingApproval, and the comment is
                    ' filed under the origin module.
                    If lastAction.StatusID = StatusType.Draft Or lastAction.StatusID = StatusType.Rejected Then

                        wrapperSettings.EditContentMode = editMode
                        UpdateWrapperContent(wrapperSettings.WrapperContent, moduleId, user, StatusType.AwaitingApproval)
                        SettingsController.SetModuleSettings(SettingsScope.ModuleSettings, moduleId, wrapperSettings)

                        HistoryController.AddHistory(WorkflowTarget.Modules, moduleId, StatusType.AwaitingApproval, user.UserID)


                        If newComment IsNot Nothing AndAlso newComment.Comment <> "" Then
                            CommentController.AddComment(WorkflowTarget.Modules, workflowLink.ModuleIDOrigin, newComment)
                        End If

                    End If

                Case WorkflowTransition.Cancel
                    ' Cancel from Draft or Rejected records Canceled, then DisIntegrateModule
                    ' deletes the draft when it is a linked clone.
                    If lastAction.StatusID = StatusType.Draft Or lastAction.StatusID = StatusType.Rejected Then
                        HistoryController.AddHistory(WorkflowTarget.Modules, moduleId, StatusType.Canceled, user.UserID)
                        DisIntegrateModule(moduleId, wrapperSettings, listContentIds)
                    End If

                Case WorkflowTransition.Aprove
                    ' Approve is allowed only from AwaitingApproval and marks the draft Published.
                    ' For a workflow link, the origin is also marked Published and the draft is
                    ' merged into it and deleted. For a PublishedView link, only the published
                    ' permission is applied.
                    If lastAction.StatusID = StatusType.AwaitingApproval Then

                        HistoryController.AddHistory(WorkflowTarget.Modules, moduleId, StatusType.Published, user.UserID)

                        If workflowLink.LinkTypeID = LinkType.WorkFlow Then
                            HistoryController.AddHistory(WorkflowTarget.Modules, workflowLink.ModuleIDOrigin, StatusType.Published, user.UserID)
                            IntegrateModule(moduleId, wrapperSettings, listContentIds)
                        ElseIf workflowLink.LinkTypeID = LinkType.PublishedView Then
                            WorkFlowPermissions.SetModulePublishedPermission(moduleId)
                        End If

                    End If


            End Select
            Return True

        End Function

        ''' <summary>
        ''' Page counterpart of the module transitions, driven by the page's last history status.
        ''' Copying, deleting and approving act on the request's active tab rather than on tabid, so
        ''' callers run this from the page being processed. Returns True on every path.
        ''' </summary>
        Public Function ProcessWorkflowTabTransition(ByVal wTransition As WorkflowTransition, ByVal editMode As EditContentMode, ByVal tabid As Integer, ByVal user As UserInfo, Optional ByVal newComment As CommentInfo = Nothing) As Boolean

            'Retrieve current state
            Dim tablink = MwTabController.GetTabLink(tabid)
            ' With no stored link, the page is its own origin, so comments and the approval
            ' history go to tabid.
            If tablink Is Nothing Then
                tablink = New MwLinkTabsEntity
                tablink.TabIdorigin = tabid
            End If

            Dim lastAction = HistoryController.GetLastAction(WorkflowTarget.Pages, tabid, CType(-1, StatusType))
            Dim targetTabId As Integer

            Select Case wTransition

                Case WorkflowTransition.Change
                    ' From AwaitingApproval, Rejected or Canceled, a Draft entry is added. From
                    ' Published or HistoryViewed, the active tab is copied as a page-workflow tab
                    ' and linked, and no history entry is written here.
                    Select Case lastAction.StatusID
                        Case StatusType.AwaitingApproval, StatusType.Rejected, StatusType.Canceled
                            If newComment IsNot Nothing AndAlso newComment.Comment <> "" Then

                                CommentController.AddComment(WorkflowTarget.Pages, tablink.TabIdorigin, newComment)
                            End If
                            HistoryController.AddHistory(WorkflowTarget.Pages, tabid, StatusType.Draft, user.UserID)
                        Case StatusType.Published, StatusType.HistoryViewed
                            targetTabId = MwTabController.CopyTab(NukeHelper.PortalSettings.ActiveTab.TabID, NukeHelper.PortalSettings.PortalId, "", "", LinkType.PageWorkFlow)
                            MwTabController.UpdateTabLink(tabid, targetTabId)

                            If newComment IsNot Nothing AndAlso newComment.Comment <> "" Then
                                CommentController.AddComment(WorkflowTarget.Pages, tablink.TabIdorigin, newComment)
                            End If
                    End Select

                Case WorkflowTransition.Submit
                    ' Submit is allowed only from Draft or Rejected and records AwaitingApproval,
                    ' with the comment filed under the origin page.
                    If lastAction.StatusID = StatusType.Draft Or lastAction.StatusID = StatusType.Rejected Then

                        HistoryController.AddHistory(WorkflowTarget.Pages, tabid, StatusType.AwaitingApproval, user.UserID)
                        If newComment IsNot Nothing AndAlso newComment.Comment <> "" Then

                            CommentController.AddComment(WorkflowTarget.Pages, tablink.TabIdorigin, newComment)
                        End If
                    End If

                Case WorkflowTransition.Cancel
                    ' Cancel records Canceled before deleting the active tab.
                    If lastAction.StatusID = StatusType.Draft Or lastAction.StatusID = StatusType.Rejected Then
                        HistoryController.AddHistory(WorkflowTarget.Pages, tabid, StatusType.Canceled, user.UserID)
                        MwTabController.DeleteTab(NukeHelper.PortalSettings.ActiveTab.TabID, NukeHelper.PortalSettings.PortalId)
                    End If

                Case WorkflowTransition.Aprove
                    ' Approve is allowed only from AwaitingApproval. When the page has no link,
                    ' the origin is tabid itself, so it receives two Published entries.
                    If lastAction.StatusID = StatusType.AwaitingApproval Then

                        HistoryController.AddHistory(WorkflowTarget.Pages, tabid, StatusType.Published, user.UserID)

                        HistoryController.AddHistory(WorkflowTarget.Pages, tablink.TabIdorigin, StatusType.Published, user.UserID)
                        MwTabController.ApproveTab(NukeHelper.PortalSettings.ActiveTab.TabID, NukeHelper.PortalSettings.PortalId)

                    End If


            End Select
            Return True

        End Function

#End Region

#Region "Wrapped Module"


        ''' <summary>
        ''' Turns off caching on the module and requires a module flow, which SetWrapModuleDef
        ''' checks. It builds WrapperSettings from the workflow module's settings, starts the
        ''' content with the current user, copies ContentSettings and records history. Finally it
        ''' swaps the module's definition to the wrapper and clears the tab caches. Returns False
        ''' without changing settings when no flow exists.
        ''' </summary>
        Private Function SetWrappedModule(portalId As Integer, moduleId As Integer, workflowModuleId As Integer, setDraft As Boolean, Optional ByVal locale As String = "") As Boolean

            Dim _moduleController As New ModuleController
            Dim _module = _moduleController.GetModule(moduleId, -1)

            If _module IsNot Nothing Then
                ' A CacheTime of 0 turns off output caching for this module.
                _module.CacheTime = 0
                ModuleController.UpdateModule(_module)
            End If

            'Switch to the WrapperModuleDefinition
            If SetWrapModuleDef(_module.ModuleDefID) Then

                ' setDraft picks the status used for both the wrapper content and the first
                ' history entry.
                Dim contentStatus As StatusType
                If setDraft Then
                    contentStatus = StatusType.Draft
                Else
                    contentStatus = StatusType.Published
                End If

                ' The workflow module's settings supply the categories module and the fallback
                ' flag for the new wrapper.
                Dim _workflowContentSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, workflowModuleId)

                Dim _settings = New WrapperSettings()
                ' Records the module's original definition before the swap below replaces it.
                ' IntegrateModule later uses this value to find the module flow.
                _settings.ModuleDefId = _module.ModuleDefID
                _settings.CategoriesModuleId = _workflowContentSettings.CategoriesModuleId
                _settings.AllowFallBack = _workflowContentSettings.AllowFallBack
                _settings.WorkflowModuleId = workflowModuleId
                If locale <> "" Then
                    _settings.IsLocalized = True
                    _settings.LocaleCode = locale
                End If
                InitWrapperContent(_settings.WrapperContent, moduleId, UserController.GetCurrentUserInfo, contentStatus)
                SettingsController.SetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleId, _settings)

                ' ContentSettings are cloned from the workflow module before being stored for the
                ' wrapped module.
                Dim settingsCloned = CType(ReflectionHelper.CloneObject(SettingsController.GetModuleSettings(Of ContentSettings)(SettingsScope.ModuleSettings, workflowModuleId)), ContentSettings)
                SettingsController.SetModuleSettings(Of ContentSettings)(SettingsScope.ModuleSettings, moduleId, settingsCloned, False)

                Dim workflowSettings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
                MwModuleController.UpdateAdditionalModuleAttributes(_module.ModuleID, _module.TabID)
                HistoryController.AddHistory(WorkflowTarget.Modules, _module.ModuleID, contentStatus, UserController.GetCurrentUserInfo.UserID)

                ' Workflow permissions are applied only when the portal's moderation settings
                ' request it.
                If workflowSettings.ModerationSettings.ApplyWorkflowPermission Then
                    WorkFlowPermissions.SetModuleWrappedPermission(NukeHelper.PortalSettings.ActiveTab.TabID, moduleId, workflowModuleId)
                End If

                ' The swap comes after every read of _module.ModuleDefID above. From now on the
                ' module renders through the wrapper definition.
                Data.DataProvider.Instance().SwapModuleDefinition(moduleId, ModuleWrapperDefId)

                ' Both the module and permission caches for the tab are cleared, so the new
                ' definition and permissions are read from the database.
                DataCache.ClearModuleCache(_module.TabID)
                DataCache.ClearModulePermissionsCache(_module.TabID)

                Return True
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Requires a module flow for the definition. For each control key of the original
        ''' definition that the wrapper lacks, it adds a wrapper control cloned from the wrapper's
        ''' default control. Any key the wrapped module uses, such as an edit key, then resolves to
        ''' the wrapper's control source. Returns True whenever a flow exists.
        ''' </summary>
        Private Function SetWrapModuleDef(moduleDefId As Integer) As Boolean

            Dim moduleFlow = ModuleFlowFactory.GetModuleFlowByModuleDefId(moduleDefId)
            If moduleFlow Is Nothing Then
                Return False
            End If

            Dim result As Boolean = True

            Dim definitionController As New ModuleDefinitionController
            Dim _moduleControls = ModuleControlController.GetModuleControls(moduleDefId)
            ' Takes the first wrapper control registered under the empty key as the template, so
            ' the wrapper definition must have one.
            Dim wrapperControl = DirectCast(ModuleControlController.GetModuleControlsByKey("", ModuleWrapperDefId)(0), ModuleControlInfo)

            For Each moduleControl As ModuleControlInfo In _moduleControls
                Dim existingControls = ModuleControlController.GetModuleControlsByKey(moduleControl.ControlKey, ModuleWrapperDefId)
                If existingControls.Count = 0 Then
                    'Add a new Wrapper control on the fly
                    Dim _wrapperControl As New ModuleControlInfo
                    _wrapperControl.ControlKey = moduleControl.ControlKey
                    _wrapperControl.ControlSrc = wrapperControl.ControlSrc
                    _wrapperControl.ControlType = wrapperControl.ControlType
                    _wrapperControl.ModuleDefID = wrapperControl.ModuleDefID
                    _wrapperControl.HelpURL = wrapperControl.HelpURL
                    _wrapperControl.ControlTitle = wrapperControl.ControlTitle
                    _wrapperControl.IconFile = wrapperControl.IconFile
                    _wrapperControl.ViewOrder = wrapperControl.ViewOrder
                    ' Controls added here never support partial rendering, whatever the template
                    ' says.
                    _wrapperControl.SupportsPartialRendering = False
                    ModuleControlController.AddModuleControl(_wrapperControl)

                End If

            Next
            Return result

        End Function

        ''' <summary>
        ''' For a Workflow or Translate link, merges the draft (moduleId) into its origin. It copies
        ''' the title, replaces the module and tab-module settings, and moves content according to
        ''' EditContentMode. It then copies the last updater, saves the origin's wrapper settings
        ''' and deletes the draft. targetSettings and originSettings are the same object.
        ''' </summary>
        Public Sub IntegrateModule(ByVal moduleId As Integer, ByVal wrapperSettings As WrapperSettings, Optional ByVal listContentIds As List(Of Integer) = Nothing)

            Dim _moduleController As New ModuleController
            Dim _moduleLink = MwLinkController.GetModuleLinkCopy(moduleId)

            If _moduleLink IsNot Nothing AndAlso (_moduleLink.LinkTypeID = LinkType.Workflow Or _moduleLink.LinkTypeID = LinkType.Translate) Then

                Dim originModuleId = _moduleLink.ModuleIDOrigin
                Dim originSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, originModuleId)

                ' When a module is its own origin, the content merge and the deletion below are
                ' skipped.
                Dim targetModuleId = originModuleId
                Dim targetSettings = originSettings
                Dim originAdditionalModuleAttributes = MwModuleController.GetAdditionalModuleAttributes(moduleId)
                Dim targetAdditionalModuleAttributes = MwModuleController.GetAdditionalModuleAttributes(originModuleId)

                'Integrate current identity on external settings
                Dim _legacyModuleController As New ModuleController

                ' Each module is fetched on its own tab, as given by its additional attributes.
                Dim _sourceModule As ModuleInfo = _legacyModuleController.GetModule(moduleId, CInt(originAdditionalModuleAttributes.TabId), True)
                Dim _destModule As ModuleInfo = _legacyModuleController.GetModule(originModuleId, CInt(targetAdditionalModuleAttributes.TabId), True)
                If _sourceModule IsNot Nothing AndAlso _destModule IsNot Nothing Then
                    _destModule.ModuleTitle = _sourceModule.ModuleTitle
                    _legacyModuleController.UpdateModule(_destModule)
                End If

                'Integrate Module settings
                _legacyModuleController.DeleteModuleSettings(_destModule.ModuleID)
                ' Origin module settings were deleted first, so the draft's keys replace them
                ' entirely. Every value is stored as a string.
                Dim sourceSettings = _legacyModuleController.GetModuleSettings(moduleId)
                For Each Setting As DictionaryEntry In sourceSettings
                    _legacyModuleController.UpdateModuleSetting(_destModule.ModuleID, Setting.Key.ToString, Setting.Value.ToString)
                Next
                ' Tab-module settings are handled the same way, cleared on the origin and then
                ' copied from the draft.
                _legacyModuleController.DeleteTabModuleSettings(_destModule.TabModuleID)
                _legacyModuleController.CopyTabModuleSettings(_sourceModule, _destModule)

                'Integrate content if identity content is applied
                If targetModuleId <> moduleId Then
                    Dim moduleFlow = ModuleFlowFactory.GetModuleFlowByModuleDefId(targetSettings.ModuleDefId)
                    If moduleFlow IsNot Nothing Then
                        Dim itemController = moduleFlow.GetModuleController(moduleFlow.GetMainItemType)
                        If itemController IsNot Nothing Then
                            ' OverWriteLinked adds every draft item to the origin without removing
                            ' existing origin items. KeepLinked leaves the origin's content
                            ' unchanged. CloneContent deletes every origin item and then copies
                            ' the draft's content across.
                            Select Case wrapperSettings.EditContentMode
                                Case EditContentMode.OverWriteLinked
                                    'Retrieve the draft Items
                                    Dim draftcontent = itemController.GetItems(moduleId)
                                    If draftcontent.Count > 0 Then
                                        'We reinitialize the linked content with the current draft content
                                        For Each itm In draftcontent
                                            itemController.AddItem(targetModuleId, itm)
                                        Next
                                    End If

                                Case EditContentMode.KeepLinked
                                    'We do nothing, the current module view preserves the original module settings and content
                                Case EditContentMode.CloneContent
                                    Dim sourcecontent = itemController.GetItems(targetModuleId)
                                    If sourcecontent.Count > 0 Then
                                        For Each itm In sourcecontent
                                            If itm IsNot Nothing Then
                                                'We delete all the content from the origin
                                                itemController.DeleteItem(itm)
                                            End If
                                        Next
                                    End If

                                    'We create a new copy of all the content
                                    MwModuleController.CopyModuleContent(moduleId, wrapperSettings, targetModuleId, moduleFlow, -1)

                            End Select

                        End If

                    End If
                    ' Only the last-updater fields come from the draft; the origin keeps its own
                    ' author, dates and version.
                    IntegrateWrapperContent(targetSettings.WrapperContent, wrapperSettings.WrapperContent)
                End If

                'Update Wrapper Module Settings (Version, Status, Linked Module)
                SettingsController.SetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, targetModuleId, targetSettings)


                ' The draft is deleted last, after all of its settings and content have been read.
                If targetModuleId <> moduleId Then
                    MwModuleController.DeleteModule(moduleId)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Deletes the draft module when it is linked to a different origin. Translate links and
        ''' modules that are their own origin are left in place, and the origin is never touched.
        ''' </summary>
        Private Sub DisIntegrateModule(ByVal moduleId As Integer, ByVal wrapperSettings As WrapperSettings, Optional ByVal listContentIds As List(Of Integer) = Nothing)
            'Disintegrate the module and return back to standard module.
            Dim _moduleController As New ModuleController

            Dim _moduleLink = MwLinkController.GetModuleLinkCopy(moduleId)
            If _moduleLink IsNot Nothing AndAlso Not _moduleLink.LinkTypeID = LinkType.Translate Then
                'the content to be deleted is the draft content
                Dim TargetModuleId = _moduleLink.ModuleIDOrigin
                If TargetModuleId <> moduleId Then
                    'Delete the draft module
                    MwModuleController.DeleteModule(moduleId)
                End If
            End If
        End Sub

#End Region

    End Module

End Namespace
