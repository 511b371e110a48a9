Option Strict On
Option Explicit On

Namespace UI.Controls
Partial Public Class GeneralSettings

    '''<summary>
    '''plNotificationType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plNotificationType As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''rblNotificationType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblNotificationType As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''plEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plEmail As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''plCategoryModule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plCategoryModule As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlCategoryModule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlCategoryModule As Global.Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ModuleSelector

    '''<summary>
    '''lblModeration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblModeration As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkCanApproveMyChanges control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCanApproveMyChanges As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkAllEditorCanModifiy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAllEditorCanModifiy As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkApplyWorkflowPermission control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkApplyWorkflowPermission As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblLocalization control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLocalization As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkAllowFallBack control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAllowFallBack As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cmdUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdUpdate As Global.DotNetNuke.UI.WebControls.CommandButton

    '''<summary>
    '''cmdCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCancel As Global.DotNetNuke.UI.WebControls.CommandButton
End Class
End Namespace
