Imports DotNetNuke.Common
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Skins.Controls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security

Namespace UI.Controls

    ''' <summary>
    ''' The workflow toolbar of a wrapper module: its status, a link between the published module
    ''' and its draft, and the step the user may take (change, submit or cancel, approve or reject).
    ''' It raises ChangeContentLayout with the style of the module's status.
    ''' </summary>
    Public Class WorkFlowControl
        Inherits WorkflowUserControlBase

        Protected WithEvents lblStatus As Label
        Protected WithEvents lnkOtherVersion As HyperLink
        Protected WithEvents ctlModeration As Moderation

        ''' <summary>
        ''' Raised once per load while the toolbar is shown, with mw and the status name, for
        ''' example mwAwaitingApproval; it is not raised when the toolbar hides.
        ''' </summary>
        Public Event ChangeContentLayout(ByVal layout As String)

        Private ReadOnly Property Wrapper() As ContentModuleBase
            Get
                ' The control must sit directly inside a ContentModuleBase; any other parent makes
                ' DirectCast throw InvalidCastException.
                Return DirectCast(Parent, ContentModuleBase)
            End Get
        End Property

        Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            If Not DisplayWorkflow Then
                ctlModeration.ModerationMode = WorkflowTransition.None
                Visible = False
                Exit Sub
            End If
            Dim lastAction As HistoryInfo = Wrapper.LastAction
            Dim status As StatusType = If(lastAction.StatusID = 0, StatusType.Published, CType(lastAction.StatusID, StatusType))
            ' The localized status name and the wrapper content's version fill the Status text;
            ' the tests expect, for example, "Status: Published (version 1.0)".
            lblStatus.Text = String.Format(Localization.GetString("Status", LocalResourceFile), Localization.GetString(status.ToString, ContentModuleBase.GlobalSharedResourceFile), WrapperSettings.WrapperContent.Version)

            Dim mode As WorkflowTransition = WorkflowTransition.None
            ' A pending module links to the published page. It may be approved only with Aprove,
            ' and only if the settings let users approve their own changes or the last action was
            ' someone else's. Any other pending status offers Submit to those who may submit.
            If Wrapper.IsPending Then
                lnkOtherVersion.Text = Localization.GetString("ViewPublished", LocalResourceFile)
                lnkOtherVersion.NavigateUrl = NavigateURL(Wrapper.TabId)
                If status = StatusType.AwaitingApproval Then
                    If Me(WorkFlowPermission.Aprove) AndAlso (WorkflowSettings.ModerationSettings.CanApproveMyChanges OrElse lastAction.UserID <> UserId) Then
                        mode = WorkflowTransition.Aprove
                    End If
                ElseIf Me(WorkFlowPermission.Submit) Then
                    mode = WorkflowTransition.Submit
                End If
            ElseIf Wrapper.DraftModuleId <> -1 Then
                lnkOtherVersion.Text = Localization.GetString("ViewDraft", LocalResourceFile)
                lnkOtherVersion.NavigateUrl = NavigateURL(Wrapper.TabId, "", Constants.Http.DisplayStatus & "=" & StatusType.Draft.ToString)
            ElseIf Me(WorkFlowPermission.Submit) Then
                mode = WorkflowTransition.Change
            End If
            lnkOtherVersion.Visible = lnkOtherVersion.NavigateUrl <> ""
            ctlModeration.ModerationMode = mode
            ' The localize step is offered only when more than one locale is enabled.
            ctlModeration.EnableLocalize = Localization.GetEnabledLocales().Count > 1
            RaiseEvent ChangeContentLayout("mw" & status.ToString)
        End Sub

        ''' <summary>Takes the step on the module; then shows the page as the step leaves it, or the messages when it failed.</summary>
        Private Sub ctlModeration_Modify(ByVal sender As Object, ByVal e As WorkflowEventArgs) Handles ctlModeration.Modify
            ' Target and edit mode are set on the event before it is handed to
            ' ProcessWorkflowEvent.
            e.WorkflowTarget = WorkflowTarget.Modules
            e.EditMode = WrapperSettings.EditContentMode
            Dim messages As Dictionary(Of String, ModuleMessage.ModuleMessageType) = WorkflowController.ProcessWorkflowEvent(e, ModuleId, Wrapper.TabId, SharedResourceFile, WrapperSettings, UserInfo)
            Dim failed As Boolean = False
            ' Unlike the page workflow, every message is shown on the module, and any RedError
            ' then cancels the redirect.
            For Each message As KeyValuePair(Of String, ModuleMessage.ModuleMessageType) In messages
                If message.Value = ModuleMessage.ModuleMessageType.RedError Then
                    failed = True
                End If
                DotNetNuke.UI.Skins.Skin.AddModuleMessage(Wrapper, message.Key, message.Value)
            Next
            If failed Then
                Exit Sub
            End If
            ' Change and Localize lead to the page showing the draft, and Submit to the page
            ' showing what awaits approval. Other steps lead to the plain page.
            Select Case e.Action
                Case WorkflowAction.Change, WorkflowAction.Localize
                    Response.Redirect(NavigateURL(Wrapper.TabId, "", Constants.Http.DisplayStatus & "=" & StatusType.Draft.ToString), True)
                Case WorkflowAction.Submit
                    Response.Redirect(NavigateURL(Wrapper.TabId, "", Constants.Http.DisplayStatus & "=" & StatusType.AwaitingApproval.ToString), True)
                Case Else
                    Response.Redirect(NavigateURL(Wrapper.TabId), True)
            End Select
        End Sub

    End Class

End Namespace
