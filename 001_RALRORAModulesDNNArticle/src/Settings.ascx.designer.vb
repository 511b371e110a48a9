Option Strict On
Option Explicit On

Partial Public Class Settings
    Inherits DotNetNuke.Entities.Modules.ModuleSettingsBase

    Public Sub New()
    End Sub

    '''<summary>
    '''Table1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''dshGeneral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dshGeneral As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblGeneral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblGeneral As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lbTabs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbTabs As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboTabs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTabs As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbEditTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbEditTab As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboEditTabs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboEditTabs As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbTagCloudModule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbTagCloudModule As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboTagCloudModule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTagCloudModule As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbPageSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbPageSize As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtPageSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPageSize As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RangeValidator2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RangeValidator2 As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''lbEnablePage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbEnablePage As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkEnablePage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEnablePage As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbDisplayCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbDisplayCategory As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkDisplayCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkDisplayCategory As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblDisplayAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisplayAll As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkDisplayAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkDisplayAll As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblDisplayAllArticles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisplayAllArticles As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboDisplayArticles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboDisplayArticles As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblRepeatLayout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblRepeatLayout As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboRepeatLayout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboRepeatLayout As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbCheckPermission control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbCheckPermission As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkCheckPermission control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCheckPermission As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblShowMyArticles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowMyArticles As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkShowMyArticles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowMyArticles As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbNumber As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Rangevalidator11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Rangevalidator11 As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''lbRepeatColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbRepeatColumn As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtRepeatColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRepeatColumn As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RangeValidator4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RangeValidator4 As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''lbRepeatDirection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbRepeatDirection As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboRepeatDirection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboRepeatDirection As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbShowEditIcon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbShowEditIcon As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkShowEditIcon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowEditIcon As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbPageControlType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbPageControlType As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboPageControlType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboPageControlType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbEnableRSS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbEnableRSS As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkEnableRSS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEnableRSS As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbOrderField control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbOrderField As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboOrderField control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOrderField As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboOrder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOrder As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbShowFeaturedFirst control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbShowFeaturedFirst As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkShowFeaturedFirst control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowFeaturedFirst As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbSEOFriendly control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbSEOFriendly As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkSEOFriendly control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSEOFriendly As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblURL As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ddlDirectory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlDirectory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblShowMeToAdminOnly control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowMeToAdminOnly As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkShowMeToAdminOnly control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowMeToAdminOnly As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbTrackLinkClicks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbTrackLinkClicks As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkTrackLinkClicks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkTrackLinkClicks As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbRefreshTrackURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbRefreshTrackURL As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkRefreshTrackURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkRefreshTrackURL As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbShowMeToRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbShowMeToRoles As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkShowMeToRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowMeToRoles As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''lbFilterjavascript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbFilterjavascript As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkFilterjavascript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFilterjavascript As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlTemplateSelector control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlTemplateSelector As Global.RALRORA.Modules.DNNArticle.TemplateSelector

    '''<summary>
    '''lbHeaderTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbHeaderTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlHeaderTemplateSelector control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlHeaderTemplateSelector As Global.RALRORA.Modules.DNNArticle.TemplateSelector

    '''<summary>
    '''lbFooterTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbFooterTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlFooterTemplateSelector control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlFooterTemplateSelector As Global.RALRORA.Modules.DNNArticle.TemplateSelector

    '''<summary>
    '''lblCSS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCSS As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ddlCSS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlCSS As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbTokenUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbTokenUser As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkTokenUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkTokenUser As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbTextofNewContent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbTextofNewContent As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtTextofNewContent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTextofNewContent As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbReplaceArticleWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbReplaceArticleWith As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtReplaceArticleWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReplaceArticleWith As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbReplaceArticlesWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbReplaceArticlesWith As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtReplaceArticlesWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReplaceArticlesWith As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbReplaceCategoryWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbReplaceCategoryWith As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtReplaceCategoryWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReplaceCategoryWith As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbReplaceCategoriesWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbReplaceCategoriesWith As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtReplaceCategoriesWith control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReplaceCategoriesWith As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbSearchIndexNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbSearchIndexNumber As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtSearchIndexNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSearchIndexNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Rangevalidator7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Rangevalidator7 As Global.System.Web.UI.WebControls.RangeValidator
End Class
