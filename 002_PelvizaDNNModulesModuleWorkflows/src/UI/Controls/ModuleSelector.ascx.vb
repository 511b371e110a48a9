Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Services.Localization
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.DNN.UI.Controls

Namespace UI.Controls

    ''' <summary>
    ''' Chooses a module of the portal (an existing one, from the kinds the Show flags ask for: all
    ''' modules when none is asked for), or a new one (its page, desktop module and title).
    ''' </summary>
    Public Class ModuleSelector
        Inherits PelvizaUserControlBase

        ''' <summary>
        ''' rblModuleType decides which of pnlExisting and pnlNew is visible; SelectedModule reads
        ''' cboModules for an existing module, and cboTabs, cboDesktopModules and txtTitle for a new
        ''' one.
        ''' </summary>
        Protected WithEvents rblModuleType As RadioButtonList
        Protected WithEvents pnlExisting As Panel
        Protected WithEvents cboModules As DropDownList
        Protected WithEvents pnlNew As Panel
        Protected WithEvents cboTabs As DropDownList
        Protected WithEvents cboDesktopModules As DropDownList
        Protected WithEvents txtTitle As TextBox

        ''' <summary>
        ''' ModuleSelected is raised only when the user changes cboModules, and carries a freshly
        ''' built SelectedModule. ModuleTypeChanged is raised only when rblModuleType changes.
        ''' DataBind raises neither event.
        ''' </summary>
        Public Event ModuleSelected(ByVal sender As Object, ByVal e As SelectedModuleEventArgs)
        Public Event ModuleTypeChanged(ByVal sender As Object, ByVal e As ModuleTypeChangedEventArgs)

        ''' <summary>
        ''' A key missing from ViewState reads as False, so every flag is off until it is set; once
        ''' set, its value rides in ViewState across postbacks.
        ''' </summary>
        Private Function Flag(ByVal name As String) As Boolean
            Return ViewState(name) IsNot Nothing AndAlso CBool(ViewState(name))
        End Function

        ''' <summary>
        ''' The four Show flags are read only by IsListed and can be combined; each flag that is set
        ''' adds its kind of module to cboModules.
        ''' </summary>
        Public Property ShowCandidateModules() As Boolean
            Get
                Return Flag("ShowCandidateModules")
            End Get
            Set(ByVal value As Boolean)
                ViewState("ShowCandidateModules") = value
            End Set
        End Property

        Public Property ShowModuleWrappers() As Boolean
            Get
                Return Flag("ShowModuleWrappers")
            End Get
            Set(ByVal value As Boolean)
                ViewState("ShowModuleWrappers") = value
            End Set
        End Property

        Public Property ShowModuleWorkflows() As Boolean
            Get
                Return Flag("ShowModuleWorkflows")
            End Get
            Set(ByVal value As Boolean)
                ViewState("ShowModuleWorkflows") = value
            End Set
        End Property

        Public Property ShowContentLists() As Boolean
            Get
                Return Flag("ShowContentLists")
            End Get
            Set(ByVal value As Boolean)
                ViewState("ShowContentLists") = value
            End Set
        End Property

        ''' <summary>Whether the user may switch between an existing and a new module.</summary>
        Public Property EnableNew() As Boolean
            Get
                Return Flag("EnableNew")
            End Get
            Set(ByVal value As Boolean)
                ViewState("EnableNew") = value
            End Set
        End Property

        Public Property SelectedModuleType() As ModuleType
            Get
                ' With nothing stored, the type defaults to Existing, so the existing-module panel
                ' is the one shown first.
                Return If(ViewState("SelectedModuleType") Is Nothing, ModuleType.Existing, CType(ViewState("SelectedModuleType"), ModuleType))
            End Get
            Set(ByVal value As ModuleType)
                ViewState("SelectedModuleType") = value
            End Set
        End Property

        Public Property SelectedModuleId() As Integer
            Get
                ' -1 means no module. It equals the value of the NoModule item that DataBind adds
                ' first to cboModules, so an unset id selects that item.
                Return If(ViewState("SelectedModuleId") Is Nothing, -1, CInt(ViewState("SelectedModuleId")))
            End Get
            Set(ByVal value As Integer)
                ViewState("SelectedModuleId") = value
            End Set
        End Property

        ''' <summary>The module chosen: an existing one (its id, page and title) or the new one to add.</summary>
        Public ReadOnly Property SelectedModule() As SelectedModuleEventArgs
            Get
                ' The result is built anew on every read from the controls' current values, so
                ' each read in the Existing case queries the module again.
                Dim result As New SelectedModuleEventArgs
                result.ModuleType = SelectedModuleType
                If SelectedModuleType = ModuleType.Existing Then
                    ' An empty value and the NoModule item both give -1. That skips the lookup and
                    ' leaves TabId, title and desktop module id as the new SelectedModuleEventArgs
                    ' holds them.
                    result.ModuleId = If(cboModules.SelectedValue = "", -1, CInt(cboModules.SelectedValue))
                    If result.ModuleId <> -1 Then
                        Dim objModule As ModuleInfo = New ModuleController().GetModule(result.ModuleId, -1)
                        ' If the module no longer exists, ModuleId keeps the chosen id while the
                        ' other fields stay unset.
                        If objModule IsNot Nothing Then
                            result.TabId = objModule.TabID
                            result.ModuleTitle = objModule.ModuleTitle
                            result.DesktopModuleId = objModule.DesktopModuleID
                        End If
                    End If
                Else
                    ' ModuleId is never set for a new module. An empty list gives -1, as
                    ' cboDesktopModules does when no desktop module passed the support check. The
                    ' title is only trimmed, so it may be empty.
                    result.TabId = If(cboTabs.SelectedValue = "", -1, CInt(cboTabs.SelectedValue))
                    result.DesktopModuleId = If(cboDesktopModules.SelectedValue = "", -1, CInt(cboDesktopModules.SelectedValue))
                    result.ModuleTitle = txtTitle.Text.Trim
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Example: with only ShowModuleWrappers set, a wrapper module with no link or a
        ''' non-Workflow link is listed and one linked as Workflow is not. Any other module falls
        ''' through to the last test and is left out.
        ''' </summary>
        Private Function IsListed(ByVal objModule As ModuleInfo) As Boolean
            Dim defId As Integer = objModule.ModuleDefID
            ' No flag set means no filter: every module is listed.
            If Not (ShowCandidateModules OrElse ShowModuleWrappers OrElse ShowModuleWorkflows OrElse ShowContentLists) Then
                Return True
            End If
            ' Candidates are modules of a supported definition that are not themselves workflow
            ' modules.
            If ShowCandidateModules AndAlso WorkflowController.IsSupportedModuleDef(defId) AndAlso Not WorkflowController.IsWorkflowModule(defId) Then
                Return True
            End If
            ' Once a module has the wrapper definition and wrappers are asked for, this branch
            ' alone decides; its link lookup runs once per such module on every DataBind.
            If ShowModuleWrappers AndAlso defId = WorkflowController.ModuleWrapperDefId Then
                Dim link As MwLinkModulesEntity = MwLinkController.GetModuleLinkCopy(objModule.ModuleID)
                Return link Is Nothing OrElse link.LinkTypeID <> LinkType.Workflow
            End If
            Return (ShowModuleWorkflows AndAlso defId = WorkflowController.ModuleWorkflowDefId) OrElse
                (ShowContentLists AndAlso defId = WorkflowController.ModuleContentListDefId)
        End Function

        ''' <summary>
        ''' Every list is rebuilt from scratch, reading the flags, SelectedModuleType and
        ''' SelectedModuleId, so these must be set before the call; earlier list contents are
        ''' dropped.
        ''' </summary>
        Public Overrides Sub DataBind()
            rblModuleType.Items.Clear()
            For Each type As ModuleType In New ModuleType() {ModuleType.Existing, ModuleType.New}
                ' Item values are the enum names, which rblModuleType_SelectedIndexChanged parses
                ' back; the texts come from resource keys such as ModuleType.Existing.
                rblModuleType.Items.Add(New ListItem(Localization.GetString("ModuleType." & type.ToString, LocalResourceFile), type.ToString))
            Next
            rblModuleType.SelectedValue = SelectedModuleType.ToString
            ' Hiding the radio list does not change the panels, which still follow
            ' SelectedModuleType; with EnableNew off the user stays on whichever panel that type
            ' shows.
            rblModuleType.Visible = EnableNew
            pnlExisting.Visible = SelectedModuleType = ModuleType.Existing
            pnlNew.Visible = SelectedModuleType = ModuleType.New

            Dim tabs As Dictionary(Of Integer, TabInfo) = New TabController().GetTabsByPortal(PortalSettings.PortalId)
            cboModules.Items.Clear()
            cboModules.Items.Add(New ListItem(Localization.GetString("NoModule", LocalResourceFile), "-1"))
            ' A module id already in the list is skipped, so each module appears once, labelled
            ' with the page it was first met on here.
            For Each objModule As ModuleInfo In New ModuleController().GetAllTabsModules(PortalSettings.PortalId, False)
                If IsListed(objModule) AndAlso cboModules.Items.FindByValue(objModule.ModuleID.ToString) Is Nothing Then
                    Dim tabName As String = If(tabs.ContainsKey(objModule.TabID), tabs(objModule.TabID).TabName, "")
                    cboModules.Items.Add(New ListItem(tabName & " > " & objModule.ModuleTitle, objModule.ModuleID.ToString))
                End If
            Next
            Dim selected As ListItem = cboModules.Items.FindByValue(SelectedModuleId.ToString)
            ' Example: a stored id of 42 that the filter left out matches no item, so index 0, the
            ' NoModule item, is shown, while SelectedModuleId still holds 42.
            cboModules.SelectedIndex = If(selected Is Nothing, 0, cboModules.Items.IndexOf(selected))

            cboTabs.Items.Clear()
            For Each tab As TabInfo In PortalSettings.DesktopTabs
                cboTabs.Items.Add(New ListItem(tab.TabName, tab.TabID.ToString))
            Next
            cboDesktopModules.Items.Clear()
            For Each desktopModule As DesktopModuleInfo In New DesktopModuleController().GetDesktopModules()
                ' Only desktop modules the workflow supports can be chosen for a new module.
                If WorkflowController.IsSupportedDesktopModule(desktopModule.DesktopModuleID) Then
                    cboDesktopModules.Items.Add(New ListItem(desktopModule.FriendlyName, desktopModule.DesktopModuleID.ToString))
                End If
            Next
        End Sub

        Private Sub cboModules_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboModules.SelectedIndexChanged
            ' The id is stored so the next DataBind reselects it; the list starts with the -1
            ' item, so a value is always there to convert.
            SelectedModuleId = CInt(cboModules.SelectedValue)
            RaiseEvent ModuleSelected(Me, SelectedModule)
        End Sub

        Private Sub rblModuleType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rblModuleType.SelectedIndexChanged
            SelectedModuleType = CType([Enum].Parse(GetType(ModuleType), rblModuleType.SelectedValue), ModuleType)
            ' The panels are switched here because DataBind need not run on this postback.
            pnlExisting.Visible = SelectedModuleType = ModuleType.Existing
            pnlNew.Visible = SelectedModuleType = ModuleType.New
            RaiseEvent ModuleTypeChanged(Me, New ModuleTypeChangedEventArgs(SelectedModuleType))
        End Sub

    End Class

End Namespace
