Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security.Permissions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Skins.Controls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.UI.Controls

Namespace UI.Controls

    ''' <summary>
    ''' The page workflow, a skin object on every page: a page is changed as a hidden draft copy
    ''' (its modules copied with it), which is submitted, then approved (copied back to the page and
    ''' deleted), rejected or canceled. It shows to those who may submit or approve pages: the roles
    ''' given SUBMITTAB or APPROVETAB on the page, or SUBMIT or APROVE on the workflow module.
    ''' </summary>
    Public Class PageWorkFlow
        Inherits PelvizaUserControlBase

        Protected WithEvents pnlPageWorkflow As HtmlGenericControl
        Protected WithEvents lblStatus As Label
        Protected WithEvents lnkOtherVersion As HyperLink
        Protected WithEvents ctlModeration As Moderation

        ''' <summary>
        ''' On a draft copy this is the copy's own tab id, not the origin's.
        ''' </summary>
        Private ReadOnly Property TabId() As Integer
            Get
                Return PortalSettings.ActiveTab.TabID
            End Get
        End Property

        ''' <summary>
        ''' Superusers and administrators pass at once. Otherwise a page permission with the tab key
        ''' granted to the user, or to a role the user is in, decides. Failing that, the module key
        ''' on the portal's workflow module decides, and with no such module the answer is False.
        ''' </summary>
        Private Function HasPermission(ByVal tabPermission As WorkFlowPermission, ByVal modulePermission As WorkFlowPermission) As Boolean
            Dim user As DotNetNuke.Entities.Users.UserInfo = UserInfo
            If user.IsSuperUser OrElse user.IsInRole(PortalSettings.AdministratorRoleName) Then
                Return True
            End If
            For Each permission As TabPermissionInfo In PortalSettings.ActiveTab.TabPermissions
                ' Entries with AllowAccess off are skipped, not counted as denials; an entry with
                ' a negative UserID stands for its role.
                If permission.AllowAccess AndAlso permission.PermissionKey = WorkFlowPermissions.PermissionKey(tabPermission) AndAlso
                    (permission.UserID = user.UserID OrElse (permission.UserID < 0 AndAlso user.IsInRole(permission.RoleName))) Then
                    Return True
                End If
            Next
            Dim workflowModule As ModuleInfo = New ModuleController().GetModuleByDefinition(PortalSettings.PortalId, Constants.Business.ModuleWorkflowName)
            Return workflowModule IsNot Nothing AndAlso ModulePermissionController.HasModulePermission(workflowModule.ModulePermissions, WorkFlowPermissions.PermissionKey(modulePermission))
        End Function

        Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' Both checks run before anything else; with neither permission, the control hides and
            ' offers no step.
            Dim canSubmit As Boolean = HasPermission(WorkFlowPermission.SubmitTab, WorkFlowPermission.Submit)
            Dim canApprove As Boolean = HasPermission(WorkFlowPermission.ApproveTab, WorkFlowPermission.Aprove)
            If Not canSubmit AndAlso Not canApprove Then
                ctlModeration.ModerationMode = WorkflowTransition.None
                Visible = False
                Exit Sub
            End If
            Dim link As MwLinkTabsEntity = MwTabController.GetTabLink(TabId)
            Dim lastAction As HistoryInfo = HistoryController.GetLastAction(WorkflowTarget.Pages, TabId)
            ' A page with no history yet has StatusID 0 and is shown as Published.
            Dim status As StatusType = If(lastAction.StatusID = 0, StatusType.Published, CType(lastAction.StatusID, StatusType))
            lblStatus.Text = String.Format(Localization.GetString("Status", LocalResourceFile), Localization.GetString(status.ToString, SharedResourceFile))
            Dim mode As WorkflowTransition = WorkflowTransition.None
            ' On the draft copy the link leads to the origin. An approver may approve only while
            ' the copy awaits approval, and a submitter may submit only a Draft or Rejected copy,
            ' so a copy in any other status offers no step.
            If link IsNot Nothing AndAlso link.TabIdcopy = TabId Then
                lnkOtherVersion.Text = Localization.GetString("ViewPublished", LocalResourceFile)
                lnkOtherVersion.NavigateUrl = NavigateURL(link.TabIdorigin)
                If status = StatusType.AwaitingApproval Then
                    If canApprove Then
                        mode = WorkflowTransition.Aprove
                    End If
                ElseIf canSubmit AndAlso (status = StatusType.Draft OrElse status = StatusType.Rejected) Then
                    mode = WorkflowTransition.Submit
                End If
            ElseIf MwTabController.DraftTabExist(TabId) <> -1 Then
                lnkOtherVersion.Text = Localization.GetString("ViewDraft", LocalResourceFile)
                lnkOtherVersion.NavigateUrl = NavigateURL(MwTabController.DraftTabExist(TabId))
            ElseIf canSubmit Then
                mode = WorkflowTransition.Change
            End If
            lnkOtherVersion.Visible = lnkOtherVersion.NavigateUrl <> ""
            ctlModeration.ModerationMode = mode
            ctlModeration.EnableLocalize = False
        End Sub

        ''' <summary>Takes the step on the page (a page with no history yet counts as published), then shows the page the step leads to.</summary>
        Private Sub ctlModeration_Modify(ByVal sender As Object, ByVal e As WorkflowEventArgs) Handles ctlModeration.Modify
            ' The link is read before the step, so the redirect after approving, rejecting or
            ' canceling uses the origin fetched here.
            Dim link As MwLinkTabsEntity = MwTabController.GetTabLink(TabId)
            ' Before the first change of a page with no history, a Published entry is recorded, so
            ' the history starts from the published state.
            If e.Action = WorkflowAction.Change AndAlso HistoryController.GetLastAction(WorkflowTarget.Pages, TabId).StatusID = 0 Then
                HistoryController.AddHistory(WorkflowTarget.Pages, TabId, Business.StatusType.Published, UserId)
            End If
            e.WorkflowTarget = WorkflowTarget.Pages
            ' With no module id and default WrapperSettings, the step acts on the page itself.
            Dim messages As Dictionary(Of String, ModuleMessage.ModuleMessageType) = WorkflowController.ProcessWorkflowEvent(e, -1, TabId, SharedResourceFile, New WrapperSettings, UserInfo)
            For Each message As KeyValuePair(Of String, ModuleMessage.ModuleMessageType) In messages
                ' Only the first error is shown, as a page message, and the redirect is skipped;
                ' messages of other kinds are not shown.
                If message.Value = ModuleMessage.ModuleMessageType.RedError Then
                    DotNetNuke.UI.Skins.Skin.AddPageMessage(Page, "", message.Key, "")
                    Exit Sub
                End If
            Next
            ' Change leads to the new draft copy and Submit stays on the current page. Any other
            ' step goes to the origin when a link was found, otherwise to this page.
            Select Case e.Action
                Case WorkflowAction.Change
                    Response.Redirect(NavigateURL(MwTabController.DraftTabExist(TabId)), True)
                Case WorkflowAction.Submit
                    Response.Redirect(NavigateURL(TabId), True)
                Case Else
                    Response.Redirect(NavigateURL(If(link Is Nothing, TabId, link.TabIdorigin)), True)
            End Select
        End Sub

    End Class

End Namespace
