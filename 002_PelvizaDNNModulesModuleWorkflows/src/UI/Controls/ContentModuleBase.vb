Imports System.IO
Imports DotNetNuke.Entities.Modules
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Settings

Namespace UI.Controls

    ''' <summary>
    ''' Base of the controls of a wrapper module. Its view (the wrapper's default control, which the
    ''' wrapper definition also has under each key of the wrapped definition) hosts the wrapped
    ''' module's control of the same key (SlaveModuleBase). It decides whether the module shows on
    ''' the page: a pending copy (draft, awaiting approval) shows instead of the published module to
    ''' those who work on it when the page asks for it (DisplayStatus), and a translation shows in
    ''' its language instead of the module it translates. A content list's view lists the contents
    ''' of the wrapper modules (or, under the key ApproveContents, loads the list that approvers
    ''' moderate), and its settings control edits the list's ContentSettings.
    ''' </summary>
    Public MustInherit Class ContentModuleBase
        Inherits WorkflowModuleBase

        Private _WrapperSettings As WrapperSettings
        Private _LastAction As HistoryInfo
        Private _SlaveModuleBase As PortalModuleBase
        Private _IsVisible As Nullable(Of Boolean)

        ''' <summary>The module's shared resources: status names, actions, messages.</summary>
        Public Shared ReadOnly Property GlobalSharedResourceFile() As String
            Get
                Return "~/DesktopModules/" & Constants.Business.ConstModuleName & "/App_LocalResources/SharedResources.resx"
            End Get
        End Property

        Public Property WrapperSettings() As WrapperSettings
            Get
                If _WrapperSettings Is Nothing Then
                    _WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, ModuleId)
                End If
                Return _WrapperSettings
            End Get
            Set(ByVal value As WrapperSettings)
                _WrapperSettings = value
            End Set
        End Property

        ''' <summary>The module's last workflow action (empty when it has none).</summary>
        Public ReadOnly Property LastAction() As HistoryInfo
            Get
                If _LastAction Is Nothing Then
                    _LastAction = HistoryController.GetLastAction(WorkflowTarget.Modules, ModuleId)
                End If
                Return _LastAction
            End Get
        End Property

        ''' <summary>The wrapped module's control this view hosts, or Nothing.</summary>
        Public ReadOnly Property SlaveModuleBase() As PortalModuleBase
            Get
                Return _SlaveModuleBase
            End Get
        End Property

        ''' <summary>True when the page shows its modules (no control key asked for).</summary>
        Public ReadOnly Property IsViewMode() As Boolean
            Get
                Return String.IsNullOrEmpty(Request.QueryString("ctl"))
            End Get
        End Property

        ''' <summary>The status of the copies the page is asked to show (Published when none is asked for).</summary>
        Public ReadOnly Property DisplayStatus() As StatusType
            Get
                Dim value As String = Request.QueryString(Constants.Http.DisplayStatus)
                If String.IsNullOrEmpty(value) Then
                    Return StatusType.Published
                End If
                Return Common.GetEnum(Of StatusType)(value)
            End Get
        End Property

        ''' <summary>True while the module waits for approval or is a draft (its last action is not a publication).</summary>
        Public ReadOnly Property IsPending() As Boolean
            Get
                Dim status As Integer = LastAction.StatusID
                Return status <> 0 AndAlso status <> StatusType.Published AndAlso status <> Business.StatusType.HistoryViewed
            End Get
        End Property

        ''' <summary>The pending draft copy of this module, or -1.</summary>
        Public ReadOnly Property DraftModuleId() As Integer
            Get
                For Each link As MwLinkModulesEntity In MwLinkController.GetModuleLinksByOrigin(ModuleId, LinkType.Workflow)
                    Return link.ModuleIDCopy
                Next
                Return -1
            End Get
        End Property

        Private ReadOnly Property WorksOnWorkflow() As Boolean
            Get
                Return Me(WorkFlowPermission.Submit) OrElse Me(WorkFlowPermission.Aprove) OrElse Me(WorkFlowPermission.Edit)
            End Get
        End Property

        Public ReadOnly Property IsVisible() As Boolean
            Get
                If Not _IsVisible.HasValue Then
                    _IsVisible = ComputeIsVisible()
                End If
                Return _IsVisible.Value
            End Get
        End Property

        Private Function ComputeIsVisible() As Boolean
            If Not IsViewMode Then
                Return True
            End If
            If IsPending Then
                Return DisplayStatus <> StatusType.Published AndAlso WorksOnWorkflow
            End If
            If DisplayStatus <> StatusType.Published AndAlso DraftModuleId <> -1 AndAlso WorksOnWorkflow Then
                Return False
            End If
            Dim culture As String = System.Threading.Thread.CurrentThread.CurrentCulture.Name
            If WrapperSettings.IsLocalized Then
                Return WrapperSettings.LocaleCode = culture
            End If
            For Each translation As AdditionalModuleAttributesInfo In MwLinkController.GetLocalizedModuleLinkList(ModuleId)
                Dim translated As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, translation.ModuleId)
                If translated.LocaleCode = culture AndAlso HistoryController.GetLastAction(WorkflowTarget.Modules, translation.ModuleId).StatusID = StatusType.Published Then
                    Return False
                End If
            Next
            Return Not IsFallBack OrElse WrapperSettings.AllowFallBack
        End Function

        ''' <summary>True when the page is in another language than the portal's and the module shows its own (no translation of it is shown).</summary>
        Public ReadOnly Property IsFallBack() As Boolean
            Get
                Return Not WrapperSettings.IsLocalized AndAlso System.Threading.Thread.CurrentThread.CurrentCulture.Name <> PortalSettings.DefaultLanguage
            End Get
        End Property

        ''' <summary>Whether the workflow toolbar shows: in the page view of a moderated wrapper, to those who may submit or approve.</summary>
        Public ReadOnly Property DisplayWorkflow() As Boolean
            Get
                Return IsViewMode AndAlso IsVisible AndAlso WrapperSettings.IsModerated AndAlso WrapperSettings.ModuleDefId <> -1 AndAlso
                    (Me(WorkFlowPermission.Submit) OrElse Me(WorkFlowPermission.Aprove))
            End Get
        End Property

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            If IsWrapperView() Then
                If Not IsVisible Then
                    HideModule()
                Else
                    LoadSlaveModule()
                End If
            ElseIf FindControl("pnlContentList") IsNot Nothing AndAlso Request.QueryString("ctl") = ApproveContentsKey Then
                FindControl("pnlContentList").Visible = False
                Dim approve As Control = LoadControl("~/DesktopModules/" & Constants.Business.ConstModuleName & "/UI/Controls/ApproveContents.ascx")
                approve.ID = ApproveContentsKey
                Controls.Add(approve)
            Else
                AddClickHandler("cmdUpdateList", AddressOf UpdateListSettings)
                AddClickHandler("cmdCancelList", Sub(sender As Object, args As EventArgs) Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(), True))
                Dim grid As GridView = TryCast(FindControl("grdContentList"), GridView)
                If grid IsNot Nothing Then
                    AddHandler grid.PageIndexChanging, Sub(sender As Object, args As GridViewPageEventArgs)
                                                           grid.PageIndex = args.NewPageIndex
                                                           BindContentList(grid)
                                                       End Sub
                End If
            End If
        End Sub

#Region "Content list"

        ''' <summary>The control key under which a content list shows the contents awaiting approval, for approvers to moderate.</summary>
        Public Const ApproveContentsKey As String = "ApproveContents"

        Private _ListSettings As ContentSettings

        ''' <summary>The settings of a content list module: which contents it lists and how many a page.</summary>
        Public ReadOnly Property ListSettings() As ContentSettings
            Get
                If _ListSettings Is Nothing Then
                    _ListSettings = SettingsController.GetModuleSettings(Of ContentSettings)(SettingsScope.ModuleSettings, ModuleId)
                End If
                Return _ListSettings
            End Get
        End Property

        Private Sub AddClickHandler(ByVal id As String, ByVal handler As EventHandler)
            Dim button As IButtonControl = TryCast(FindControl(id), IButtonControl)
            If button IsNot Nothing Then
                AddHandler button.Click, handler
            End If
        End Sub

        ''' <summary>
        ''' A content list (its markup holds grdContentList) lists the contents of the portal's wrapper
        ''' modules with their status; its settings control (peListSettings) edits its ContentSettings.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim grid As GridView = TryCast(FindControl("grdContentList"), GridView)
            If grid IsNot Nothing AndAlso FindControl("pnlContentList").Visible AndAlso Not IsPostBack Then
                BindContentList(grid)
                Dim settingsLink As HyperLink = TryCast(FindControl("lnkListSettings"), HyperLink)
                If settingsLink IsNot Nothing Then
                    settingsLink.NavigateUrl = EditUrl("ListSettings")
                    settingsLink.Visible = IsEditable
                End If
                Dim approveLink As HyperLink = TryCast(FindControl("lnkApproveContents"), HyperLink)
                Dim workflowModule As ModuleInfo = New ModuleController().GetModuleByDefinition(PortalId, Constants.Business.ModuleWorkflowName)
                If approveLink IsNot Nothing AndAlso workflowModule IsNot Nothing Then
                    approveLink.NavigateUrl = DotNetNuke.Common.Globals.NavigateURL(workflowModule.TabID, ApproveContentsKey, "mid=" & workflowModule.ModuleID)
                End If
            End If
            Dim editor As DotNetNuke.UI.WebControls.PropertyEditorControl = TryCast(FindControl("peListSettings"), DotNetNuke.UI.WebControls.PropertyEditorControl)
            If editor IsNot Nothing Then
                editor.DataSource = ListSettings
                editor.DataBind()
            End If
        End Sub

        ''' <summary>The contents of the wrapper modules, newest first: only the author's when the settings name one, at most MaxItems, PageSize a page.</summary>
        Private Sub BindContentList(ByVal grid As GridView)
            Dim contents As New List(Of ContentInfo)
            Dim controller As New ContentController
            For Each wrapper As ModuleInfo In WorkflowController.GetWrappedModules(PortalId)
                Dim flow As Providers.IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(wrapper.ModuleID)
                For Each content As ContentInfo In controller.GetContentList(wrapper.ModuleID)
                    ' The one content of a module without items is in the state of its module.
                    Dim moduleStatus As Integer = If(flow.HasItems, 0, HistoryController.GetLastAction(WorkflowTarget.Modules, wrapper.ModuleID).StatusID)
                    If moduleStatus <> 0 Then
                        content.Status = CType(moduleStatus, StatusType)
                    End If
                    If ListSettings.Author = DotNetNuke.Common.Utilities.Null.NullInteger OrElse content.AuthorID = ListSettings.Author Then
                        content.Url = DotNetNuke.Common.Globals.NavigateURL(wrapper.TabID, "", If(content.Status = StatusType.Published, "", Constants.Http.DisplayStatus & "=" & content.Status.ToString))
                        contents.Add(content)
                    End If
                Next
            Next
            contents.Sort(Function(x, y) y.LastUpdate.CompareTo(x.LastUpdate))
            If ListSettings.MaxItems > 0 AndAlso contents.Count > ListSettings.MaxItems Then
                contents.RemoveRange(ListSettings.MaxItems, contents.Count - ListSettings.MaxItems)
            End If
            grid.AllowPaging = ListSettings.PageSize > 0
            grid.PageSize = Math.Max(ListSettings.PageSize, 1)
            grid.DataSource = contents
            grid.DataBind()
        End Sub

        Private Sub UpdateListSettings(ByVal sender As Object, ByVal e As EventArgs)
            SettingsController.SetModuleSettings(Of ContentSettings)(SettingsScope.ModuleSettings, ModuleId, ListSettings)
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(), True)
        End Sub

#End Region

        ''' <summary>True for the wrapper's view control (registered under the wrapper's default key and copied under the others).</summary>
        Private Function IsWrapperView() As Boolean
            If ModuleConfiguration Is Nothing OrElse ModuleConfiguration.ModuleDefID <> WorkflowController.ModuleWrapperDefId Then
                Return False
            End If
            Dim views As ArrayList = ModuleControlController.GetModuleControlsByKey("", WorkflowController.ModuleWrapperDefId)
            Return views.Count > 0 AndAlso String.Equals(AppRelativeVirtualPath.TrimStart("~"c, "/"c), DirectCast(views(0), ModuleControlInfo).ControlSrc.TrimStart("~"c, "/"c), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>A module that does not show leaves out its container too.</summary>
        Private Sub HideModule()
            Dim c As Control = Parent
            While c IsNot Nothing AndAlso Not TypeOf c Is DotNetNuke.UI.Containers.Container
                c = c.Parent
            End While
            If c IsNot Nothing Then
                c.Visible = False
            Else
                Visible = False
            End If
        End Sub

        ''' <summary>Loads the wrapped definition's control of the asked key into the wrapper, as a control of this module.</summary>
        Private Sub LoadSlaveModule()
            If WrapperSettings.ModuleDefId = -1 Then
                Exit Sub
            End If
            Dim key As String = If(Request.QueryString("ctl"), "")
            Dim controls As ArrayList = ModuleControlController.GetModuleControlsByKey(key, WrapperSettings.ModuleDefId)
            If controls.Count = 0 Then
                Exit Sub
            End If
            Dim wrappedControl As ModuleControlInfo = DirectCast(controls(0), ModuleControlInfo)
            If wrappedControl.ControlType = DotNetNuke.Security.SecurityAccessLevel.Edit AndAlso Not Me(WorkFlowPermission.Edit) Then
                Exit Sub
            End If
            Dim slave As Control = LoadControl("~/" & wrappedControl.ControlSrc.TrimStart("~"c, "/"c))
            slave.ID = Path.GetFileNameWithoutExtension(wrappedControl.ControlSrc)
            _SlaveModuleBase = TryCast(slave, PortalModuleBase)
            If _SlaveModuleBase IsNot Nothing Then
                Dim configuration As ModuleInfo = ModuleConfiguration.Clone()
                configuration.ModuleDefID = WrapperSettings.ModuleDefId
                configuration.ModuleControl = wrappedControl
                _SlaveModuleBase.ModuleConfiguration = configuration
            End If
            Dim holder As Control = FindControl("WrapperControlWrapper")
            If holder Is Nothing Then
                holder = Me
            End If
            holder.Controls.Add(slave)
        End Sub

    End Class

End Namespace
