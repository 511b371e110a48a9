#Region " References "

Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common.Lists
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security.Permissions
Imports Pelviza.DNN.UI
Imports Pelviza.DNN.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business

#End Region

Namespace UI.Controls

    Public MustInherit Class GeneralSettings
        Inherits Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ContentModuleBase

        ''' <summary>
        ''' BindData fills the controls only on the first request, so on postbacks the posted values
        ''' are kept for cmdUpdate to read.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            Try
                If Not Me.Page.IsPostBack Then
                    BindData()
                End If

                ' The trial checks run on every request and can disable the update button.
                Dim trialCtrl As Pelviza.DNN.Security.Trial.TrialController = Pelviza.DNN.Security.Trial.TrialController.Instance(New ModuleWorkflows.Security.TrialProvider())
                trialCtrl.LimitEdit(Me)
                If trialCtrl.LimitModule(Me) Then
                    cmdUpdate.Enabled = False
                End If

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub


        Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL())
        End Sub

        ''' <summary>
        ''' Validates the notification addresses first. Only if they all pass are the workflow
        ''' settings and this module's wrapper settings saved; otherwise an error message is shown
        ''' and nothing is stored.
        ''' </summary>
        Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click

            Try
                Dim mailverif As Boolean = True

                Const strseparator As String = ";"
                ' An empty box skips validation, so clearing the field is allowed.
                If txtEmail.Text <> "" Then
                    Dim realMailAdress As Array = Split(txtEmail.Text, strseparator)
                    For Each s As String In realMailAdress
                        If s.Trim() <> "" AndAlso Not IsValidEmail(s.Trim()) Then
                            mailverif = False
                            Exit For
                        End If
                    Next
                End If

                If mailverif = True Then
                    ' The text is stored exactly as typed, not as the trimmed split parts.
                    Me.WorkflowSettings.ModerationSettings.NotificationEmails = txtEmail.Text
                    Me.WorkflowSettings.ModerationSettings.NotificationType = Common.GetEnum(Of ModuleWorkflows.Settings.NotificationType)(rblNotificationType.SelectedValue)
                    Me.WorkflowSettings.ModerationSettings.CanApproveMyChanges = chkCanApproveMyChanges.Checked
                    Me.WorkflowSettings.ModerationSettings.AllEditorCanModifiy = chkAllEditorCanModifiy.Checked
                    Me.WorkflowSettings.ModerationSettings.ApplyWorkflowPermission = chkApplyWorkflowPermission.Checked

                    ' Moderation options are saved under the portal's id at portal scope, not
                    ' under this module's id.
                    Pelviza.DNN.Settings.SettingsController.SetModuleSettings(Of ModuleWorkflows.Settings.WorkflowSettings)(Pelviza.DNN.Settings.SettingsScope.PortalSettings, Me.PortalId, Me.WorkflowSettings)

                    ' The category module and fallback flag belong to the wrapper settings, which
                    ' are saved under this module's id.
                    Me.WrapperSettings.CategoriesModuleId = ctlCategoryModule.SelectedModule.ModuleId
                    Me.WrapperSettings.AllowFallBack = chkAllowFallBack.Checked

                    Pelviza.DNN.Settings.SettingsController.SetModuleSettings(Of ModuleWorkflows.Settings.WrapperSettings)(Pelviza.DNN.Settings.SettingsScope.ModuleSettings, Me.ModuleId, Me.WrapperSettings)
                    ' The chosen category module is also handed to CategoryController keyed by
                    ' this module's id, after the module settings are stored.
                    CategoryController.CategoriesModuleIdByModuleId(Me.ModuleId, False) = Me.WrapperSettings.CategoriesModuleId

                    Response.Redirect(DotNetNuke.Common.Globals.NavigateURL())
                Else
                    DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, DotNetNuke.Services.Localization.Localization.GetString("WrongEmails.Message", Me.LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
                End If

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

        ''' <summary>
        ''' The radio list holds NotificationType names from ToString, which cmdUpdate parses back
        ''' with GetEnum.
        ''' </summary>
        Private Sub BindData()
            rblNotificationType.SelectedValue = Me.WorkflowSettings.ModerationSettings.NotificationType.ToString
            txtEmail.Text = Me.WorkflowSettings.ModerationSettings.NotificationEmails

            ctlCategoryModule.SelectedModuleId = Me.WrapperSettings.CategoriesModuleId
            ctlCategoryModule.DataBind()

            chkAllowFallBack.Checked = Me.WrapperSettings.AllowFallBack

            chkCanApproveMyChanges.Checked = Me.WorkflowSettings.ModerationSettings.CanApproveMyChanges
            chkAllEditorCanModifiy.Checked = Me.WorkflowSettings.ModerationSettings.AllEditorCanModifiy
            chkApplyWorkflowPermission.Checked = Me.WorkflowSettings.ModerationSettings.ApplyWorkflowPermission

        End Sub

        Public Function IsValidEmail(ByVal strIn As String) As Boolean
            Return Regex.IsMatch(strIn, "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
        End Function

        Private Sub BindLayout()
            FormHelper.BindEnumListControl(Of ModuleWorkflows.Settings.NotificationType)(Me.rblNotificationType, SharedResourceFile)
        End Sub

#Region " Web Form Designer Generated Code "

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

        ''' <summary>
        ''' BindLayout fills the notification list during Init, before BindData sets its
        ''' SelectedValue in Page_Load. It runs only on the first request, because on postbacks the
        ''' list items are restored from ViewState.
        ''' </summary>
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
            If Not Me.IsPostBack Then
                BindLayout()
            End If
        End Sub

#End Region

    End Class

End Namespace
