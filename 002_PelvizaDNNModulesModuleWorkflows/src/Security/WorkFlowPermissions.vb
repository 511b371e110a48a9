' Installs, repairs and removes the workflow permission definitions in the DotNetNuke permission
' tables, and moves Submit, Aprove, Edit and View grants between modules. The definitions for a
' module definition, plus the global ones stored under module definition ID -1, are loaded once
' into a locked cache that PermissionInfo reads. ResetPermissions rewrites those rows, clears the
' cache and sets a host setting flag, while UninstallPermissions deletes the rows and blanks the
' flag. PermissionKey, PermissionEnumFromKey and PermissionName are the shared vocabulary: an enum
' maps to a stored key and back, and any key the reverse mapping rejects counts as foreign. The
' draft and published methods look for the first submitter role and the first approver role on a
' module, and change grants only when both are found.
Imports System.Collections.Generic
Imports System.Reflection

Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports DotNetNuke.Security.Permissions
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Host
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Common.Utilities
Imports Pelviza.DNN.Services
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings


Namespace Security


    ''' <summary>
    ''' Being a VB Module, every member is shared, so the caches below live for the whole
    ''' application domain and are seen by every caller.
    ''' </summary>
    Public Module WorkFlowPermissions

        ''' <summary>
        ''' Cache from module definition ID to permission key to definition row. It is filled lazily
        ''' by ModulePermissionsByKey and set back to Nothing by ResetPermissions so that the next
        ''' read reloads from the database.
        ''' </summary>
        Private _ModulePermissionsByKey As Dictionary(Of Integer, Dictionary(Of String, PermissionInfo))
        ''' <summary>
        ''' Guards creation and filling of _ModulePermissionsByKey so concurrent first reads for the
        ''' same definition do not both run the loading loops.
        ''' </summary>
        Private ReadOnly _ModulePermissionsLock As New Object

        ''' <summary>
        ''' Returns the key-to-permission map for one module definition, loading it on first
        ''' request. The map merges the definition's own rows with the global rows registered under
        ''' module definition ID -1.
        ''' </summary>
        Public ReadOnly Property ModulePermissionsByKey(ByVal moduleDefId As Integer) As Dictionary(Of String, PermissionInfo)
            Get
                SyncLock _ModulePermissionsLock
                If _ModulePermissionsByKey Is Nothing Then
                    _ModulePermissionsByKey = New Dictionary(Of Integer, Dictionary(Of String, PermissionInfo))
                End If
                ' The dictionary entry is stored before it is filled, so the loops below write
                ' into the same instance that is later returned.
                If Not _ModulePermissionsByKey.ContainsKey(moduleDefId) Then
                    _ModulePermissionsByKey(moduleDefId) = New Dictionary(Of String, PermissionInfo)
                    Dim ctl As New PermissionController
                    Dim arr As ArrayList = ctl.GetPermissionsByModuleDefID(moduleDefId)
                    For Each objperm As PermissionInfo In arr
                        ' Uses Add, so two rows of this definition with the same PermissionKey
                        ' would raise an ArgumentException here.
                        _ModulePermissionsByKey(moduleDefId).Add(objperm.PermissionKey, objperm)
                    Next

                    ' Global rows are merged in with indexer assignment, so a global row replaces
                    ' a definition row that has the same key instead of failing.
                    arr = ctl.GetPermissionsByModuleDefID(-1)
                    For Each pi As PermissionInfo In arr
                        ' A SYSTEM_TAB row whose key does not already end in TAB is stored under
                        ' the key with TAB appended, so a key of VIEW becomes VIEWTAB. This keeps
                        ' tab-level rows apart from module-level rows with the same base key. Keys
                        ' such as SUBMITTAB and APPROVETAB already end in TAB and are stored
                        ' unchanged.
                        If pi.PermissionCode = "SYSTEM_TAB" And Right(pi.PermissionKey, 3) <> "TAB" Then
                            _ModulePermissionsByKey(moduleDefId)(pi.PermissionKey & "TAB") = pi
                        Else
                            _ModulePermissionsByKey(moduleDefId)(pi.PermissionKey) = pi
                        End If
                    Next
                End If
                Return _ModulePermissionsByKey(moduleDefId)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Lazily built map of the two tab-level workflow permissions, keyed by PermissionKey.
        ''' Unlike the module cache it has no lock and is never reset.
        ''' </summary>
        Private _TabPermissions As Dictionary(Of String, PermissionInfo)

        ''' <summary>
        ''' Fills the map with ApproveTab and SubmitTab on first access. When TabPermissionInfo
        ''' finds no row, a Nothing value is stored, and because the key then exists it is not
        ''' queried again.
        ''' </summary>
        Public ReadOnly Property TabPermissions() As Dictionary(Of String, PermissionInfo)
            Get
                If _TabPermissions Is Nothing Then
                    _TabPermissions = New Dictionary(Of String, PermissionInfo)
                End If
                If Not _TabPermissions.ContainsKey(PermissionKey(WorkFlowPermission.ApproveTab)) Then
                    _TabPermissions.Add(PermissionKey(WorkFlowPermission.ApproveTab), TabPermissionInfo(WorkFlowPermission.ApproveTab))
                End If
                If Not _TabPermissions.ContainsKey(PermissionKey(WorkFlowPermission.SubmitTab)) Then
                    _TabPermissions.Add(PermissionKey(WorkFlowPermission.SubmitTab), TabPermissionInfo(WorkFlowPermission.SubmitTab))
                End If
                Return _TabPermissions
            End Get
        End Property

        ''' <summary>
        ''' The host setting name under which the installation flag is kept.
        ''' </summary>
        Public ReadOnly Property GetConstHostSettingsKey() As String
            Get
                Return Constants.Security.HostSettingsKeySuffix
            End Get
        End Property

        ''' <summary>
        ''' True only when the host setting exists and equals the flag value. ResetPermissions
        ''' writes that value, and UninstallPermissions writes an empty string, which makes this
        ''' False again.
        ''' </summary>
        Public ReadOnly Property IsPermissionFlagSet() As Boolean
            Get
                Dim key As String = HostSettings.GetHostSetting(GetConstHostSettingsKey)
                Return ((Not (key) Is Nothing) AndAlso key = Constants.Security.HostSettingsFlag)
            End Get
        End Property

        ''' <summary>
        ''' Maps an enum member to the key stored in the permission tables. Any member outside these
        ''' eight cases gives Nothing. The module-level key is spelled APROVE and the tab-level key
        ''' APPROVETAB, so lookups must use exactly these strings.
        ''' </summary>
        Public ReadOnly Property PermissionKey(ByVal permission As WorkFlowPermission) As String
            Get
                Select Case permission
                    Case WorkFlowPermission.View
                        Return "VIEW"
                    Case WorkFlowPermission.Edit
                        Return "EDIT"
                    Case WorkFlowPermission.Submit
                        Return "SUBMIT"
                    Case WorkFlowPermission.Aprove
                        Return "APROVE"
                    Case WorkFlowPermission.ViewTab
                        Return "VIEWTAB"
                    Case WorkFlowPermission.EditTab
                        Return "EDITTAB"
                    Case WorkFlowPermission.SubmitTab
                        Return "SUBMITTAB"
                    Case WorkFlowPermission.ApproveTab
                        Return "APPROVETAB"
                End Select
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Reverse of PermissionKey and case-sensitive. Any other key throws, and ResetPermissions
        ''' relies on that exception to recognise and delete rows it does not own.
        ''' </summary>
        Public ReadOnly Property PermissionEnumFromKey(ByVal permissionKey As String) As WorkFlowPermission
            Get
                Select Case permissionKey
                    Case "VIEW"
                        Return WorkFlowPermission.View
                    Case "EDIT"
                        Return WorkFlowPermission.Edit
                    Case "SUBMIT"
                        Return WorkFlowPermission.Submit
                    Case "APROVE"
                        Return WorkFlowPermission.Aprove
                    Case "VIEWTAB"
                        Return WorkFlowPermission.ViewTab
                    Case "EDITTAB"
                        Return WorkFlowPermission.EditTab
                    Case "SUBMITTAB"
                        Return WorkFlowPermission.SubmitTab
                    Case "APPROVETAB"
                        Return WorkFlowPermission.ApproveTab
                    Case Else
                        Throw New Exception("Not a DsPermission")
                End Select
            End Get
        End Property


        ''' <summary>
        ''' Display names written into newly created permission rows. RemoveModuleWrappedPermission
        ''' also compares rows against these names, so changing one makes older rows stop matching.
        ''' Unknown members give an empty string.
        ''' </summary>
        Public ReadOnly Property PermissionName(ByVal permission As WorkFlowPermission) As String
            Get
                Select Case permission
                    Case WorkFlowPermission.View
                        Return "View"
                    Case WorkFlowPermission.Edit
                        Return "Edit"
                    Case WorkFlowPermission.Submit
                        Return "Submit"
                    Case WorkFlowPermission.Aprove
                        Return "Aprove"
                    Case WorkFlowPermission.ViewTab
                        Return "View Tab"
                    Case WorkFlowPermission.EditTab
                        Return "Edit Tab"
                    Case WorkFlowPermission.SubmitTab
                        Return "Submit Tab"
                    Case WorkFlowPermission.ApproveTab
                        Return "Approve Tab"
                End Select
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Returns the cached definition row for the permission, using the wrapper module
        ''' definition when no ID is passed. When no row is cached, a new PermissionInfo is built
        ''' with code, key and name only. That object has not been saved, so its PermissionID is not
        ''' a database ID until AddPermission stores it.
        ''' </summary>
        Public ReadOnly Property PermissionInfo(ByVal permission As WorkFlowPermission, Optional ByVal moduleDefId As Integer = -1) As PermissionInfo
            Get
                If (moduleDefId = -1) Then
                    moduleDefId = WorkflowController.ModuleWrapperDefId
                End If
                Dim key As String = PermissionKey(permission)
                ' This call loads the definition into the cache if needed, so the second call on
                ' the next line reads the already filled map.
                If (ModulePermissionsByKey(moduleDefId).ContainsKey(key)) Then
                    Return ModulePermissionsByKey(moduleDefId).Item(key)
                End If

                Dim perm As New PermissionInfo
                perm.PermissionCode = Constants.Security.PermissionCode
                perm.PermissionKey = PermissionKey(permission)
                perm.PermissionName = PermissionName(permission)
                Return perm
            End Get
        End Property

        ''' <summary>
        ''' Queries the database on every call for a SYSTEM_TAB row with the permission's key. It
        ''' returns the first match, or Nothing when there is no match or the result is Nothing.
        ''' </summary>
        Public ReadOnly Property TabPermissionInfo(ByVal permission As WorkFlowPermission) As PermissionInfo
            Get
                Dim perm As PermissionInfo = Nothing
                Dim ctl As New PermissionController
                Dim objperms As ArrayList = ctl.GetPermissionByCodeAndKey("SYSTEM_TAB", PermissionKey(permission))
                If Not objperms Is Nothing AndAlso objperms.Count > 0 Then
                    perm = CType(objperms(0), PermissionInfo)
                End If
                Return perm
            End Get
        End Property

        ''' <summary>
        ''' Brings the permission rows of both workflow module definitions into line with the enum.
        ''' Unknown keys are deleted, known ones are rewritten with their canonical code, key and
        ''' name, and missing Submit or Aprove rows are added. It then sets the host flag, clears
        ''' the cache and makes sure both SYSTEM_TAB rows exist.
        ''' </summary>
        Public Sub ResetPermissions()
            Dim moduleDefIds As New List(Of Integer)
            moduleDefIds.Add(WorkflowController.ModuleWorkflowDefId)
            moduleDefIds.Add(WorkflowController.ModuleWrapperDefId)
            For Each moduleDefId As Integer In moduleDefIds
                ' Records which enum members already had a row for this definition, so that the
                ' second loop adds only the missing ones.
                Dim workflowPermissions As New Hashtable
                Dim permCtr As New PermissionController
                'delete permission if it does not conform to the correct ones
                For Each perm As PermissionInfo In ModulePermissionsByKey(moduleDefId).Values
                    ' Rows with the three DotNetNuke system codes are left untouched, including
                    ' the global SYSTEM_TAB rows that the cache merges in.
                    If perm.PermissionCode <> "SYSTEM_MODULE_DEFINITION" AndAlso _
                       perm.PermissionCode <> "SYSTEM_FOLDER" AndAlso _
                       perm.PermissionCode <> "SYSTEM_TAB" Then

                        ' Only an unknown key deletes the row; other exceptions are not caught here.
                        Dim enm As WorkFlowPermission
                        Try
                            enm = PermissionEnumFromKey(perm.PermissionKey)
                        Catch ex As Exception
                            permCtr.DeletePermission(perm.PermissionID)
                            Continue For
                        End Try
                            ' Looks up the canonical row for the enum and gives it the existing
                            ' row's ID and the current definition, so UpdatePermission overwrites
                            ' the existing database row instead of creating a new one.
                            Dim perminfo As PermissionInfo = PermissionInfo(enm, moduleDefId)
                            perminfo.PermissionID = perm.PermissionID
                            perminfo.ModuleDefID = moduleDefId

                            permCtr.UpdatePermission(perminfo)
                            ' Each key occurs once in the cached dictionary, so each enum member
                            ' is added to the hashtable at most once.
                            workflowPermissions.Add(enm, True)

                    End If
                Next

                'update the core permissions
                Dim enums() As String = [Enum].GetNames(GetType(WorkFlowPermission))
                For Each modPerm As String In enums
                    ' Walks the enum by name so that any member not listed in the Select is
                    ' handled by the adding branch.
                    Dim enumiv As WorkFlowPermission = CType([Enum].Parse(GetType(WorkFlowPermission), modPerm), WorkFlowPermission)
                    Select Case enumiv
                        ' Edit, View and the four tab members are never created here. Every other
                        ' member, which includes Submit and Aprove, is added when no row for it
                        ' was seen above.
                        Case WorkFlowPermission.Edit, WorkFlowPermission.View, WorkFlowPermission.EditTab, WorkFlowPermission.ViewTab, WorkFlowPermission.SubmitTab, WorkFlowPermission.ApproveTab
                        Case Else
                            If Not workflowPermissions.ContainsKey(enumiv) Then
                                ' Because the key was not found in the cache, this normally
                                ' returns a new unsaved PermissionInfo, which AddPermission then
                                ' stores under this definition.
                                Dim perm As PermissionInfo = PermissionInfo(enumiv, moduleDefId)
                                perm.ModuleDefID = moduleDefId
                                permCtr.AddPermission(perm)
                            End If
                    End Select
                Next
            Next

            'Lock the host Defined permissions
            Dim hsKey As String = GetConstHostSettingsKey
            Dim hsController As New HostSettingsController
            ' Setting the flag here makes IsPermissionFlagSet return True from now on.
            hsController.UpdateHostSetting(hsKey, Constants.Security.HostSettingsFlag)

            'Reset the cache
            _ModulePermissionsByKey = Nothing

            'Process the separate Tab permissions
            Dim ctl As New PermissionController
            ' The two tab permissions are global rows with ModuleDefID -1. ModulePermissionsByKey
            ' merges them in and TabPermissionInfo finds them. Each is created only when no row
            ' with its code and key exists, so repeated resets do not add duplicates.
            Dim objperms As ArrayList = ctl.GetPermissionByCodeAndKey("SYSTEM_TAB", PermissionKey(WorkFlowPermission.SubmitTab))
            If objperms Is Nothing OrElse objperms.Count = 0 Then
                Dim newPermission As New PermissionInfo
                newPermission.ModuleDefID = -1
                newPermission.PermissionCode = "SYSTEM_TAB"
                newPermission.PermissionKey = PermissionKey(WorkFlowPermission.SubmitTab)
                newPermission.PermissionName = PermissionName(WorkFlowPermission.SubmitTab)
                ctl.AddPermission(newPermission)
            End If

            'Get the module permission (in order to prevent a duplicate permission name error
            objperms = ctl.GetPermissionByCodeAndKey("SYSTEM_TAB", PermissionKey(WorkFlowPermission.ApproveTab))
            If objperms Is Nothing OrElse objperms.Count = 0 Then
                'Add the module permission
                Dim newPermission As New PermissionInfo
                newPermission.ModuleDefID = -1
                newPermission.PermissionCode = "SYSTEM_TAB"
                newPermission.PermissionKey = PermissionKey(WorkFlowPermission.ApproveTab)
                newPermission.PermissionName = PermissionName(WorkFlowPermission.ApproveTab)
                ctl.AddPermission(newPermission)
            End If
        End Sub

        ''' <summary>
        ''' Removes what ResetPermissions created. Every row of both workflow definitions except
        ''' SYSTEM_MODULE_DEFINITION is deleted, then both global tab rows are removed, and the host
        ''' flag is blanked.
        ''' </summary>
        Public Sub UninstallPermissions()
            Dim permCtr As New PermissionController

            Dim moduleDefIds As New List(Of Integer)
            moduleDefIds.Add(WorkflowController.ModuleWorkflowDefId)
            moduleDefIds.Add(WorkflowController.ModuleWrapperDefId)
            For Each moduleDefId As Integer In moduleDefIds
                'Get all the module permissions
                Dim arrCore As ArrayList = permCtr.GetPermissionsByModuleDefID(moduleDefId)
                'Delete all but the module permission
                For Each perm As PermissionInfo In arrCore
                    ' Unlike ResetPermissions, this also deletes SYSTEM_FOLDER and SYSTEM_TAB rows
                    ' that belong to these two definitions.
                    If perm.PermissionCode <> "SYSTEM_MODULE_DEFINITION" Then
                        permCtr.DeletePermission(perm.PermissionID)
                    End If
                Next
            Next
            'Remove the separate tab permissions
            Dim objperms As ArrayList = permCtr.GetPermissionByCodeAndKey("SYSTEM_TAB", PermissionKey(WorkFlowPermission.SubmitTab))
            For Each perm As PermissionInfo In objperms
                ' Code and key are checked again on each returned row before it is deleted.
                If perm.PermissionCode = "SYSTEM_TAB" AndAlso perm.PermissionKey = PermissionKey(WorkFlowPermission.SubmitTab) Then
                    permCtr.DeletePermission(perm.PermissionID)
                End If
            Next
            objperms = permCtr.GetPermissionByCodeAndKey("SYSTEM_TAB", PermissionKey(WorkFlowPermission.ApproveTab))
            For Each perm As PermissionInfo In objperms
                If perm.PermissionCode = "SYSTEM_TAB" AndAlso perm.PermissionKey = PermissionKey(WorkFlowPermission.ApproveTab) Then
                    permCtr.DeletePermission(perm.PermissionID)
                End If
            Next
            'Reset the HostFlag
            Dim hsKey As String = GetConstHostSettingsKey
            Dim hsController As New HostSettingsController
            ' An empty value makes IsPermissionFlagSet False.
            hsController.UpdateHostSetting(hsKey, "")
        End Sub

        ''' <summary>
        ''' Copies role grants for Submit and Aprove from the workflow module to the module it wraps
        ''' on the same tab. Matching rows are found by the workflow definition's PermissionID, but
        ''' each copy gets the wrapper definition's PermissionID. For example, if the workflow
        ''' module grants Submit to role 5 and Aprove to roles 5 and 7, and the wrapped module
        ''' already has SUBMIT for role 5, only Aprove for roles 5 and 7 is added.
        ''' </summary>
        Public Sub SetModuleWrappedPermission(ByVal TabId As Integer, ByVal ModuleId As Integer, ByVal WorkflowModuleId As Integer)
            Dim SubmitPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Submit, WorkflowController.ModuleWorkflowDefId)
            Dim ApprovePermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Aprove, WorkflowController.ModuleWorkflowDefId)
            Dim ctlPermission As New ModulePermissionController
            Dim moduleWorkflowPermissions As ModulePermissionCollection = ctlPermission.GetModulePermissionsCollectionByModuleID(WorkflowModuleId, TabId)
            Dim alreadySet As New List(Of Integer)
            Dim ApproveAlreadySet As New List(Of Integer)
            Dim wrappedModulePermissions As ModulePermissionCollection = ctlPermission.GetModulePermissionsCollectionByModuleID(ModuleId, TabId)
            For Each modPermission As ModulePermissionInfo In wrappedModulePermissions
                ' The wrapped module's rows are compared by key, not ID, so a grant stored under
                ' either definition's ID counts as already set.
                If CType(modPermission, PermissionInfo).PermissionKey = SubmitPermission.PermissionKey Then
                    ' An existing submit grant on the wrapped module stops submit from being
                    ' copied only for the matching role.
                    alreadySet.Add(modPermission.RoleID)
                End If
                If CType(modPermission, PermissionInfo).PermissionKey = ApprovePermission.PermissionKey Then
                    ApproveAlreadySet.Add(modPermission.RoleID)
                End If
            Next
            For Each modPermission As ModulePermissionInfo In moduleWorkflowPermissions
                ' Rows for role 0 are never copied.
                If Not modPermission.RoleID = 0 Then
                    If CType(modPermission, PermissionInfo).PermissionID = SubmitPermission.PermissionID Then
                        Dim objPermission As New ModulePermissionInfo
                        objPermission.ModuleID = ModuleId
                        objPermission.ModulePermissionID = -1

                        ' PermissionInfo without a definition ID resolves to the wrapper
                        ' definition, so the new grant uses the wrapped module's own permission
                        ' ID, while code, key and name come from the workflow definition.
                        objPermission.PermissionID = PermissionInfo(WorkFlowPermission.Submit).PermissionID
                        objPermission.PermissionCode = SubmitPermission.PermissionCode
                        objPermission.PermissionKey = SubmitPermission.PermissionKey
                        objPermission.PermissionName = SubmitPermission.PermissionName

                        objPermission.AllowAccess = True

                        objPermission.RoleID = modPermission.RoleID
                        objPermission.RoleName = modPermission.RoleName
                        ' Only a role that already holds SUBMIT on the wrapped module is skipped.
                        ' Other roles are still copied.
                        If Not alreadySet.Contains(modPermission.RoleID) Then
                            ctlPermission.AddModulePermission(objPermission)
                        End If
                    ElseIf CType(modPermission, PermissionInfo).PermissionID = ApprovePermission.PermissionID Then
                        Dim objPermission2 As New ModulePermissionInfo
                        objPermission2.ModuleID = ModuleId
                        objPermission2.ModulePermissionID = -1

                        objPermission2.PermissionID = PermissionInfo(WorkFlowPermission.Aprove).PermissionID
                        objPermission2.PermissionCode = ApprovePermission.PermissionCode
                        objPermission2.PermissionKey = ApprovePermission.PermissionKey
                        objPermission2.PermissionName = ApprovePermission.PermissionName

                        objPermission2.AllowAccess = True

                        objPermission2.RoleID = modPermission.RoleID
                        objPermission2.RoleName = modPermission.RoleName
                        ' Same per-role skip as for Submit, using the approve list gathered above.
                        If Not ApproveAlreadySet.Contains(modPermission.RoleID) Then
                            ctlPermission.AddModulePermission(objPermission2)
                        End If

                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Undoes SetModuleWrappedPermission on the wrapped module. Rows are matched by code, key
        ''' and name instead of ID, because the copies carry the wrapper definition's PermissionID
        ''' but the workflow definition's strings.
        ''' </summary>
        Public Sub RemoveModuleWrappedPermission(ByVal TabId As Integer, ByVal ModuleId As Integer)
            Dim SubmitPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Submit, WorkflowController.ModuleWorkflowDefId)
            Dim ApprovePermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Aprove, WorkflowController.ModuleWorkflowDefId)
            Dim ctlPermission As New ModulePermissionController
            Dim modulePermissions As ModulePermissionCollection = ctlPermission.GetModulePermissionsCollectionByModuleID(ModuleId, TabId)
            For Each modPermission As ModulePermissionInfo In modulePermissions
                ' Code, key and name must all be equal, so a row that shares only the key with
                ' these permissions is kept.
                If CType(modPermission, PermissionInfo).PermissionCode = SubmitPermission.PermissionCode AndAlso _
                    CType(modPermission, PermissionInfo).PermissionKey = SubmitPermission.PermissionKey AndAlso _
                    CType(modPermission, PermissionInfo).PermissionName = SubmitPermission.PermissionName Then
                    ctlPermission.DeleteModulePermission(modPermission.ModulePermissionID)
                ElseIf CType(modPermission, PermissionInfo).PermissionCode = ApprovePermission.PermissionCode AndAlso _
                    CType(modPermission, PermissionInfo).PermissionKey = ApprovePermission.PermissionKey AndAlso _
                    CType(modPermission, PermissionInfo).PermissionName = ApprovePermission.PermissionName Then
                    ctlPermission.DeleteModulePermission(modPermission.ModulePermissionID)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Adjusts the permission collection of the passed module in memory for a draft, and
        ''' nothing is saved here. It finds the first non-zero role holding Submit and the first
        ''' holding Aprove. When both are found, it grants Edit and View either to those roles or to
        ''' the current user, and removes View from every other role except role 0.
        ''' </summary>
        Public Sub SetModuleDraftPermission(ByRef moduleInf As ModuleInfo)

            Dim submitPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Submit)
            Dim approvePermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Aprove)
            Dim editPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Edit)
            Dim viewPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.View)
            ' The ModerationSettings of these module settings decide below whether the submitter
            ' and approver roles, or only the current user, receive Edit and View.
            Dim workflowSettings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.ModuleSettings, NukeHelper.PortalId)
            Dim submitterRoleId As Integer = -1
            Dim approverRoleId As Integer = -1
            For Each modPermission As ModulePermissionInfo In moduleInf.ModulePermissions
                If Not modPermission.RoleID = 0 Then
                    ' The submitterRoleId = -1 test keeps the first matching role found, so later
                    ' Submit or Aprove rows for other roles are ignored.
                    If CType(modPermission, PermissionInfo).PermissionID = submitPermission.PermissionID And submitterRoleId = -1 Then
                        submitterRoleId = modPermission.RoleID
                    ElseIf CType(modPermission, PermissionInfo).PermissionID = approvePermission.PermissionID And approverRoleId = -1 Then
                        approverRoleId = modPermission.RoleID
                    End If
                End If
            Next
            ' With no submitter or no approver role the module's permissions are left unchanged.
            If Not submitterRoleId = -1 And Not approverRoleId = -1 Then
                Dim addedPermisisons As New ModulePermissionCollection
                ' For example, with Submit on role 3, Aprove on role 4 and View on roles 3, 8 and
                ' 0: the View row for role 8 is removed, role 0 keeps View, role 3 keeps its
                ' existing View, and Edit for roles 3 and 4 plus View for role 4 are added.
                If workflowSettings.ModerationSettings.AllEditorCanModifiy Then
                    For Each modPermission As ModulePermissionInfo In moduleInf.ModulePermissions
                        'Skip if the current permission doesn't belong to the moderators 
                        If modPermission.RoleID = submitterRoleId OrElse modPermission.RoleID = approverRoleId Then
                            'add the workflow edit permission to roles
                            Dim objPermission As New ModulePermissionInfo
                            objPermission.ModuleID = moduleInf.ModuleID
                            objPermission.ModulePermissionID = -1

                            objPermission.PermissionID = editPermission.PermissionID
                            objPermission.PermissionCode = editPermission.PermissionCode
                            objPermission.PermissionKey = editPermission.PermissionKey
                            objPermission.PermissionName = editPermission.PermissionName

                            objPermission.AllowAccess = True

                            objPermission.RoleID = modPermission.RoleID
                            objPermission.RoleName = modPermission.RoleName
                            If Not addedPermisisons.Contains(objPermission) Then
                                addedPermisisons.Add(objPermission)
                            End If
                            'add the workflow view permission to roles
                            objPermission = New ModulePermissionInfo
                            objPermission.ModuleID = moduleInf.ModuleID
                            objPermission.ModulePermissionID = -1

                            objPermission.PermissionID = viewPermission.PermissionID
                            objPermission.PermissionCode = viewPermission.PermissionCode
                            objPermission.PermissionKey = viewPermission.PermissionKey
                            objPermission.PermissionName = viewPermission.PermissionName

                            objPermission.AllowAccess = True

                            objPermission.RoleID = modPermission.RoleID
                            objPermission.RoleName = modPermission.RoleName
                            If Not addedPermisisons.Contains(objPermission) Then
                                addedPermisisons.Add(objPermission)
                            End If
                        End If
                    Next
                Else
                    'add the workflow edit permission to user
                    Dim objPermission As New ModulePermissionInfo
                    objPermission.ModuleID = moduleInf.ModuleID
                    objPermission.ModulePermissionID = -1

                    objPermission.PermissionID = editPermission.PermissionID
                    objPermission.PermissionCode = editPermission.PermissionCode
                    objPermission.PermissionKey = editPermission.PermissionKey
                    objPermission.PermissionName = editPermission.PermissionName

                    objPermission.AllowAccess = True

                    ' The grant goes to the current user by UserID and Username. The found check
                    ' later matches it against existing rows by UserID.
                    objPermission.UserID = UserController.GetCurrentUserInfo.UserID
                    objPermission.Username = UserController.GetCurrentUserInfo.Username
                    If Not addedPermisisons.Contains(objPermission) Then
                        addedPermisisons.Add(objPermission)
                    End If
                    'add the workflow view permission to user
                    objPermission = New ModulePermissionInfo
                    objPermission.ModuleID = moduleInf.ModuleID
                    objPermission.ModulePermissionID = -1

                    objPermission.PermissionID = viewPermission.PermissionID
                    objPermission.PermissionCode = viewPermission.PermissionCode
                    objPermission.PermissionKey = viewPermission.PermissionKey
                    objPermission.PermissionName = viewPermission.PermissionName

                    objPermission.AllowAccess = True

                    objPermission.UserID = UserController.GetCurrentUserInfo.UserID
                    objPermission.Username = UserController.GetCurrentUserInfo.Username
                    If Not addedPermisisons.Contains(objPermission) Then
                        addedPermisisons.Add(objPermission)
                    End If
                End If
                'remove workflow view on other roles
                Dim removedPermisisons As New ModulePermissionCollection
                For Each modPermission As ModulePermissionInfo In moduleInf.ModulePermissions
                    ' A View row is kept when it belongs to the current user, the submitter role,
                    ' the approver role or role 0. Every other View row is collected for removal.
                    If CType(modPermission, PermissionInfo).PermissionID = viewPermission.PermissionID AndAlso Not modPermission.UserID = UserController.GetCurrentUserInfo.UserID AndAlso Not modPermission.RoleID = submitterRoleId AndAlso Not modPermission.RoleID = approverRoleId AndAlso Not modPermission.RoleID = 0 Then
                        removedPermisisons.Add(modPermission)
                    End If
                Next
                'Remove the module permission when added to a role or user
                For Each removedPermission As ModulePermissionInfo In removedPermisisons
                    moduleInf.ModulePermissions.Remove(removedPermission)
                Next
                If addedPermisisons.Count > 0 Then
                    For Each addedPermission As ModulePermissionInfo In addedPermisisons
                        Dim found As Boolean = False
                        For Each permission As ModulePermissionInfo In moduleInf.ModulePermissions
                            ' A candidate counts as present when a row with the same PermissionID
                            ' exists for the same role or the same user, with -1 on either ID
                            ' excluded from matching. Only candidates not found are appended.
                            If addedPermission.PermissionID = permission.PermissionID Then
                                If addedPermission.RoleID = permission.RoleID AndAlso Not addedPermission.RoleID = -1 Then
                                    found = True
                                ElseIf addedPermission.UserID = permission.UserID AndAlso Not addedPermission.UserID = -1 Then
                                    found = True
                                End If
                            End If
                        Next
                        If Not found Then
                            moduleInf.ModulePermissions.Add(addedPermission)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reverses the draft setup for a module when it is published, writing straight to the
        ''' database instead of to an in-memory collection. The submitter and approver roles are
        ''' found as in SetModuleDraftPermission. When both exist, every Edit and View row held by a
        ''' user or by those two roles is deleted, a View grant for role -1 is added, and the tab's
        ''' module permission cache is cleared.
        ''' </summary>
        Public Sub SetModulePublishedPermission(ByVal ModuleId As Integer)
            Dim modctrl As New ModuleController
            ' The tab is looked up from the module ID, so a caller needs only the module ID.
            Dim modinf As ModuleInfo = modctrl.GetModule(ModuleId, NukeHelper.GetTabIdByModuleId(ModuleId), True)
            Dim moduleWorkflowPermissions As ModulePermissionCollection = modinf.ModulePermissions
            Dim submitPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Submit)
            Dim approvePermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Aprove)
            Dim editPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.Edit)
            Dim viewPermission As PermissionInfo = PermissionInfo(WorkFlowPermission.View)
            Dim submitterRoleId As Integer = -1
            Dim approverRoleId As Integer = -1
            For Each modPermission As ModulePermissionInfo In moduleWorkflowPermissions
                If Not modPermission.RoleID = 0 Then
                    If CType(modPermission, PermissionInfo).PermissionID = submitPermission.PermissionID And submitterRoleId = -1 Then
                        submitterRoleId = modPermission.RoleID
                    ElseIf CType(modPermission, PermissionInfo).PermissionID = approvePermission.PermissionID And approverRoleId = -1 Then
                        approverRoleId = modPermission.RoleID
                    End If
                End If
            Next
            If Not submitterRoleId = -1 And Not approverRoleId = -1 Then
                Dim ctlPermission As New ModulePermissionController
                For Each modPermission As ModulePermissionInfo In moduleWorkflowPermissions
                    If CType(modPermission, PermissionInfo).PermissionID = editPermission.PermissionID OrElse CType(modPermission, PermissionInfo).PermissionID = viewPermission.PermissionID Then
                        ' For example, with submitter role 3 and approver role 4, Edit and View
                        ' rows for roles 3 and 4 and for any single user are deleted, while a View
                        ' row for role 8 stays.
                        If (Not modPermission.UserID = -1) Or (modPermission.RoleID = submitterRoleId Or modPermission.RoleID = approverRoleId) Then
                            'Remove the workflow edit permission
                            ctlPermission.DeleteModulePermission(modPermission.ModulePermissionID)
                        End If
                    End If
                Next
                'add the complete module view permission to all Users
                Dim objPermission2 As New ModulePermissionInfo
                objPermission2.ModuleID = ModuleId
                objPermission2.ModulePermissionID = -1

                objPermission2.PermissionID = viewPermission.PermissionID
                objPermission2.PermissionCode = viewPermission.PermissionCode
                objPermission2.PermissionKey = viewPermission.PermissionKey
                objPermission2.PermissionName = viewPermission.PermissionName

                objPermission2.AllowAccess = True

                ' The string "-1" is converted implicitly to the Integer RoleID -1.
                objPermission2.RoleID = "-1" 'All Users ID
                objPermission2.RoleName = "All Users"

                ctlPermission.AddModulePermission(objPermission2)
                ' The database was changed directly, so cached module permissions for the tab are
                ' cleared to make the new grants visible on the next read.
                DataCache.ClearModulePermissionsCache(modinf.TabID)
            End If
        End Sub

    End Module
End Namespace
