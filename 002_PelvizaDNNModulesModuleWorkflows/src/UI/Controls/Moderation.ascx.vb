Imports DotNetNuke.Services.Localization
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.UI.Controls

Namespace UI.Controls

    ''' <summary>
    ''' The buttons of a workflow step and the comment that goes with it: change (and localize), submit
    ''' or cancel a draft (raising the minor or the major version), approve or reject. Each raises
    ''' Modify with the chosen action.
    ''' </summary>
    Public Class Moderation
        Inherits PelvizaUserControlBase

        Protected WithEvents pnlComment As Panel
        Protected WithEvents txtComment As TextBox
        Protected WithEvents rblVersion As RadioButtonList
        Protected WithEvents cboLocales As DropDownList
        Protected WithEvents cmdChange As LinkButton
        Protected WithEvents cmdLocalize As LinkButton
        Protected WithEvents cmdSubmit As LinkButton
        Protected WithEvents cmdCancel As LinkButton
        Protected WithEvents cmdApprove As LinkButton
        Protected WithEvents cmdReject As LinkButton

        ''' <summary>
        ''' Carries the chosen action, the version to raise, the locale for a Localize action, and
        ''' the comment with its author's details.
        ''' </summary>
        Public Event Modify(ByVal sender As Object, ByVal e As WorkflowEventArgs)

        ''' <summary>
        ''' Reads None while unset, which hides the whole control at PreRender.
        ''' </summary>
        Public Property ModerationMode() As WorkflowTransition
            Get
                Return If(ViewState("ModerationMode") Is Nothing, WorkflowTransition.None, CType(ViewState("ModerationMode"), WorkflowTransition))
            End Get
            Set(ByVal value As WorkflowTransition)
                ViewState("ModerationMode") = value
            End Set
        End Property

        ''' <summary>
        ''' Stays False unless set True; while False, the Localize button and locale list stay
        ''' hidden and a Localize action is refused.
        ''' </summary>
        Public Property EnableLocalize() As Boolean
            Get
                Return ViewState("EnableLocalize") IsNot Nothing AndAlso CBool(ViewState("EnableLocalize"))
            End Get
            Set(ByVal value As Boolean)
                ViewState("EnableLocalize") = value
            End Set
        End Property

        Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            If Not IsPostBack Then
                ' Minor is added first and preselected, so a submit raises the major version only
                ' when the user chooses it.
                rblVersion.Items.Add(New ListItem(Localization.GetString("VersionMinor", LocalResourceFile), VersionField.Minor.ToString))
                rblVersion.Items.Add(New ListItem(Localization.GetString("VersionMajor", LocalResourceFile), VersionField.Major.ToString))
                rblVersion.SelectedIndex = 0
                For Each locale As DotNetNuke.Services.Localization.Locale In Localization.GetEnabledLocales().Values
                    cboLocales.Items.Add(New ListItem(locale.Text, locale.Code))
                Next
            End If
        End Sub

        Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            Dim mode As WorkflowTransition = ModerationMode
            ' Only Change, Submit and Aprove show the control. Change shows cmdChange, plus
            ' cmdLocalize and the locale list when EnableLocalize is set; Submit shows submit,
            ' cancel and the version choice; Aprove shows approve and reject. The comment box is
            ' not switched here.
            Visible = mode = WorkflowTransition.Change OrElse mode = WorkflowTransition.Submit OrElse mode = WorkflowTransition.Aprove
            cmdChange.Visible = mode = WorkflowTransition.Change
            cmdLocalize.Visible = mode = WorkflowTransition.Change AndAlso EnableLocalize
            cboLocales.Visible = cmdLocalize.Visible
            cmdSubmit.Visible = mode = WorkflowTransition.Submit
            cmdCancel.Visible = mode = WorkflowTransition.Submit
            rblVersion.Visible = mode = WorkflowTransition.Submit
            cmdApprove.Visible = mode = WorkflowTransition.Aprove
            cmdReject.Visible = mode = WorkflowTransition.Aprove
            ' Button texts come from resource keys equal to the button IDs, such as "cmdSubmit",
            ' and are set again on every render.
            For Each button As LinkButton In New LinkButton() {cmdChange, cmdLocalize, cmdSubmit, cmdCancel, cmdApprove, cmdReject}
                button.Text = Localization.GetString(button.ID, LocalResourceFile)
            Next
        End Sub

        ''' <summary>Raises Modify with the action, when the step shown offers it.</summary>
        Private Sub Raise(ByVal action As WorkflowAction)
            Dim mode As WorkflowTransition = ModerationMode
            ' Repeats the visibility rules on the server, so a click for an action the current
            ' mode does not offer raises nothing. For example, in Submit mode an Aprove click
            ' exits here.
            If Not ((mode = WorkflowTransition.Change AndAlso (action = WorkflowAction.Change OrElse (action = WorkflowAction.Localize AndAlso EnableLocalize))) OrElse
                    (mode = WorkflowTransition.Submit AndAlso (action = WorkflowAction.Submit OrElse action = WorkflowAction.Cancel)) OrElse
                    (mode = WorkflowTransition.Aprove AndAlso (action = WorkflowAction.Aprove OrElse action = WorkflowAction.Reject))) Then
                Exit Sub
            End If
            Dim args As New WorkflowEventArgs
            args.Action = action
            ' The version list is read for every action, though it is only shown in Submit mode;
            ' Version keeps the WorkflowEventArgs default unless Major is chosen.
            If rblVersion.SelectedValue = VersionField.Major.ToString Then
                args.Version = VersionField.Major
            End If
            ' Only a Localize action carries the Localized mode and the chosen locale.
            If action = WorkflowAction.Localize Then
                args.LocalizationMode = LocalizationMode.Localized
                args.SelectedLocale = cboLocales.SelectedValue
            End If
            ' The comment is trimmed, and its author fields are taken from the signed-in user.
            args.Comment.Comment = txtComment.Text.Trim
            args.Comment.UserID = UserInfo.UserID
            args.Comment.AuthorUserName = UserInfo.Username
            args.Comment.AuthorEmail = UserInfo.Email
            args.Comment.AuthorFirstName = UserInfo.FirstName
            args.Comment.AuthorLastName = UserInfo.LastName
            ' Raises Modify to its handlers; when no handler is attached, nothing happens.
            RaiseEvent Modify(Me, args)
        End Sub

        Private Sub cmdChange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChange.Click
            Raise(WorkflowAction.Change)
        End Sub

        Private Sub cmdLocalize_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLocalize.Click
            Raise(WorkflowAction.Localize)
        End Sub

        Private Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSubmit.Click
            Raise(WorkflowAction.Submit)
        End Sub

        Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
            Raise(WorkflowAction.Cancel)
        End Sub

        Private Sub cmdApprove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApprove.Click
            Raise(WorkflowAction.Aprove)
        End Sub

        Private Sub cmdReject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReject.Click
            Raise(WorkflowAction.Reject)
        End Sub

    End Class

End Namespace
