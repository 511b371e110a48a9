Option Strict On
Option Explicit On


'''<summary>
'''Settings 控件。
'''</summary>
Partial Public Class Settings
    Inherits DotNetNuke.Entities.Modules.ModuleSettingsBase

    '''<summary>
    '''dshDetailView 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents dshDetailView As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblDetailView 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tblDetailView As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblViewTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblViewTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlViewTemplateSelector 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents ctlViewTemplateSelector As Global.RALRORA.Modules.DNNArticle.TemplateSelector

    '''<summary>
    '''lbRelatedArticleTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbRelatedArticleTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlRelatedArticlesTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents ctlRelatedArticlesTemplate As Global.RALRORA.Modules.DNNArticle.TemplateSelector

    '''<summary>
    '''lbPageTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbPageTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboPageTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboPageTemplate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbShowContentToPages 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbShowContentToPages As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkShowContentToPages 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkShowContentToPages As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbAttachmentTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAttachmentTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtAttachmentTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtAttachmentTemplate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblHideAttachedFileURL 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblHideAttachedFileURL As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkHideAttachedFileURL 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkHideAttachedFileURL As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblEnablePrint 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblEnablePrint As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkEnablePrint 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkEnablePrint As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbRelatedArticleLabelText 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbRelatedArticleLabelText As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtRelatedArticleLabelText 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtRelatedArticleLabelText As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbRelatedArticleLabelCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbRelatedArticleLabelCSS As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtRelatedArticleLabelCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtRelatedArticleLabelCSS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbRelatedArticleListCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbRelatedArticleListCSS As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtRelatedArticleListCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtRelatedArticleListCSS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbRelatedArticleListRepeatColumn 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbRelatedArticleListRepeatColumn As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtRelatedArticleListRepeatColumn 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtRelatedArticleListRepeatColumn As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RangeValidator3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RangeValidator3 As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''lbRelatedArticleListRepeatDirection 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbRelatedArticleListRepeatDirection As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboRelatedArticleListRepeatDirection 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboRelatedArticleListRepeatDirection As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbRelatedArticleListRepeatLayout 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbRelatedArticleListRepeatLayout As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboRelatedArticleListRepeatLayout 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboRelatedArticleListRepeatLayout As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbAttachmentLabelText 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAttachmentLabelText As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtAttachmentLabelText 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtAttachmentLabelText As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbAttachmentLabelCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAttachmentLabelCSS As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtAttachmentLabelCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtAttachmentLabelCSS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbAttachmentListCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAttachmentListCSS As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtAttachmentListCSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtAttachmentListCSS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbAttachmentListRepeatColumn 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAttachmentListRepeatColumn As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtAttachementListRepeatColumn 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtAttachementListRepeatColumn As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RangeValidator1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RangeValidator1 As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''lbAttachmentListRepeatDirection 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAttachmentListRepeatDirection As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboAttachmentListRepeatDirection 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboAttachmentListRepeatDirection As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''dshEmailNotification 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents dshEmailNotification As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblEmailNotification 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tblEmailNotification As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lbEmailAlert 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbEmailAlert As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkEmailAlert 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkEmailAlert As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbCommentFromEmailAddress 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbCommentFromEmailAddress As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtCommentFromEmailAddress 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtCommentFromEmailAddress As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RegularExpressionValidator2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RegularExpressionValidator2 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''lbEmail 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbEmail As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtEmail 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RegularExpressionValidator1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RegularExpressionValidator1 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''lbEmailSubject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbEmailSubject As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtEmailSubject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtEmailSubject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbEmailTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbEmailTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlEmailTemplateSelector 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents ctlEmailTemplateSelector As Global.RALRORA.Modules.DNNArticle.TemplateSelector

    '''<summary>
    '''lbNewArticleEmailSubjectToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbNewArticleEmailSubjectToAuthor As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtNewArticleEmailSubjectToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtNewArticleEmailSubjectToAuthor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbNewArticleEmailTemplateToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbNewArticleEmailTemplateToAuthor As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtNewArticleEmailTemplateToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtNewArticleEmailTemplateToAuthor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbApprovedArticleEmailSubjectToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbApprovedArticleEmailSubjectToAuthor As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtApprovedArticleEmailSubjectToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtApprovedArticleEmailSubjectToAuthor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbApprovedArticleEmailTemplateToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbApprovedArticleEmailTemplateToAuthor As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtApprovedArticleEmailTemplateToAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtApprovedArticleEmailTemplateToAuthor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbSubScribeRole 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbSubScribeRole As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboSubScribeRole 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboSubScribeRole As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbScribeEmailSubject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbScribeEmailSubject As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtScribeEmailSubject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtScribeEmailSubject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbScribeEmailTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbScribeEmailTemplate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtScribeEmailTemplate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtScribeEmailTemplate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''dshSecurity 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents dshSecurity As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblSecurity 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tblSecurity As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lbAutoApproved 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAutoApproved As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkAutoApproved 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkAutoApproved As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbAuthorCanEdit 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbAuthorCanEdit As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkAuthorCanEdit 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkAuthorCanEdit As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbContentManagementRoles 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbContentManagementRoles As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkContentManagementRoles 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkContentManagementRoles As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''lbLayoutDesignerRoles 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbLayoutDesignerRoles As Global.DotNetNuke.UI.UserControls.LabelControl

End Class
