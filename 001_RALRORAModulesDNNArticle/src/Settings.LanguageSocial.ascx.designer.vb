Option Strict On
Option Explicit On


Partial Public Class Settings
    Inherits DotNetNuke.Entities.Modules.ModuleSettingsBase

    '''<summary>
    '''lbCommentEmailAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbCommentEmailAddress As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtCommentEmailAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCommentEmailAddress As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''valCommentEmailAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents valCommentEmailAddress As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''lbEnableCommentEmailAlertToAuthor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbEnableCommentEmailAlertToAuthor As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkEnalbeCommentEmailAlertToAuthor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEnalbeCommentEmailAlertToAuthor As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbCommentEmailSubject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbCommentEmailSubject As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtCommentEmailSubject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCommentEmailSubject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbCommentEmailTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbCommentEmailTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtCommentEmailTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCommentEmailTemplate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbCommentRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbCommentRoles As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkCommentRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCommentRoles As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''lbApproveCommentRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbApproveCommentRoles As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkApproveCommentRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkApproveCommentRoles As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''trMultiLanguage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trMultiLanguage As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''dshMultiLanguage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dshMultiLanguage As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tbMultilanguage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbMultilanguage As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lbEnableMultiLanguage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbEnableMultiLanguage As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkEnableMultiLanguage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEnableMultiLanguage As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbMultiLanguageEditorPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbMultiLanguageEditorPage As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboMultiLanguageEditorPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboMultiLanguageEditorPage As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbDefaultLanguage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbDefaultLanguage As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboDefaultLanguage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboDefaultLanguage As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''trIntegratedWithActiveSocialJournal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trIntegratedWithActiveSocialJournal As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''dshActiveSocial control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dshActiveSocial As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tbActiveSocial control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbActiveSocial As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lbIntegrateWithActiveSocialJournal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbIntegrateWithActiveSocialJournal As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkIntegrateWithActiveSocialJournal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkIntegrateWithActiveSocialJournal As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbGUIDCreateArticle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbGUIDCreateArticle As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtGUIDCreateArticle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGUIDCreateArticle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbSecuritySettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbSecuritySettings As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboSecuritySettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboSecuritySettings As Global.System.Web.UI.WebControls.DropDownList
End Class
