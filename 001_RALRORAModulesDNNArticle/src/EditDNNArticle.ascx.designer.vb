Partial Public Class EditDNNArticle

    '''<summary>
    '''EditPanel control.
    '''</summary>
    Protected WithEvents EditPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''mnEdit control.
    '''</summary>
    Protected WithEvents mnEdit As Global.System.Web.UI.WebControls.Menu

    '''<summary>
    '''cmdSave control.
    '''</summary>
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdUpdate control.
    '''</summary>
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdCancel control.
    '''</summary>
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdDelete control.
    '''</summary>
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdMultiLanguage control.
    '''</summary>
    Protected WithEvents cmdMultiLanguage As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''panelArticle control.
    '''</summary>
    Protected WithEvents panelArticle As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Table1 control.
    '''</summary>
    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblTitle control.
    '''</summary>
    Protected WithEvents lblTitle As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtTitle control.
    '''</summary>
    Protected WithEvents txtTitle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RequiredFieldValidator1 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trArticleID control.
    '''</summary>
    Protected WithEvents trArticleID As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblID control.
    '''</summary>
    Protected WithEvents lblID As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''lbID control.
    '''</summary>
    Protected WithEvents lbID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''trAuthorID control.
    '''</summary>
    Protected WithEvents trAuthorID As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblAuthorID control.
    '''</summary>
    Protected WithEvents lblAuthorID As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''myChangeAuthor control.
    '''</summary>
    Protected WithEvents myChangeAuthor As Global.RALRORA.Modules.DNNArticle.ctlChangeAuthor

    '''<summary>
    '''lbCategories control.
    '''</summary>
    Protected WithEvents lbCategories As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tvCategory control.
    '''</summary>
    Protected WithEvents tvCategory As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''tdTagCheckBox control.
    '''</summary>
    Protected WithEvents tdTagCheckBox As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''dshCategories control.
    '''</summary>
    Protected WithEvents dshCategories As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblCategory control.
    '''</summary>
    Protected WithEvents tblCategory As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''chkTagsList control.
    '''</summary>
    Protected WithEvents chkTagsList As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''tdTagTextBox control.
    '''</summary>
    Protected WithEvents tdTagTextBox As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ats control.
    '''</summary>
    Protected WithEvents ats As Global.RALRORA.Modules.DNNArticle.AutoCompleteBySeparator

    '''<summary>
    '''plPublishDate control.
    '''</summary>
    Protected WithEvents plPublishDate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtPublishDate control.
    '''</summary>
    Protected WithEvents txtPublishDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdCalendar control.
    '''</summary>
    Protected WithEvents cmdCalendar As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''valPublishDate control.
    '''</summary>
    Protected WithEvents valPublishDate As Global.System.Web.UI.WebControls.CompareValidator

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPublishTime control.
    '''</summary>
    Protected WithEvents txtPublishTime As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RegularExpressionValidator1 control.
    '''</summary>
    Protected WithEvents RegularExpressionValidator1 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''plExpireDate control.
    '''</summary>
    Protected WithEvents plExpireDate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtExpireDate control.
    '''</summary>
    Protected WithEvents txtExpireDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdCalendar2 control.
    '''</summary>
    Protected WithEvents cmdCalendar2 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''valExpireDate control.
    '''</summary>
    Protected WithEvents valExpireDate As Global.System.Web.UI.WebControls.CompareValidator

    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtExpireTime control.
    '''</summary>
    Protected WithEvents txtExpireTime As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RegularExpressionValidator2 control.
    '''</summary>
    Protected WithEvents RegularExpressionValidator2 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''lblContent control.
    '''</summary>
    Protected WithEvents lblContent As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtContent control.
    '''</summary>
    Protected WithEvents txtContent As Global.DotNetNuke.UI.UserControls.TextEditor

    '''<summary>
    '''lblSummary control.
    '''</summary>
    Protected WithEvents lblSummary As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlSummary control.
    '''</summary>
    Protected WithEvents ctlSummary As Global.DotNetNuke.UI.UserControls.TextEditor

    '''<summary>
    '''lbKeyWords control.
    '''</summary>
    Protected WithEvents lbKeyWords As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtKeyWords control.
    '''</summary>
    Protected WithEvents txtKeyWords As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblViewOrder control.
    '''</summary>
    Protected WithEvents lblViewOrder As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtViewOrder control.
    '''</summary>
    Protected WithEvents txtViewOrder As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CompareValidator1 control.
    '''</summary>
    Protected WithEvents CompareValidator1 As Global.System.Web.UI.WebControls.CompareValidator

    '''<summary>
    '''lblFeatured control.
    '''</summary>
    Protected WithEvents lblFeatured As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkFeatured control.
    '''</summary>
    Protected WithEvents chkFeatured As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblIsApproved control.
    '''</summary>
    Protected WithEvents lblIsApproved As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkApproved control.
    '''</summary>
    Protected WithEvents chkApproved As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''trImageAndURL control.
    '''</summary>
    Protected WithEvents trImageAndURL As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''dshURL control.
    '''</summary>
    Protected WithEvents dshURL As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblURL control.
    '''</summary>
    Protected WithEvents tblURL As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''trImage control.
    '''</summary>
    Protected WithEvents trImage As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblURL control.
    '''</summary>
    Protected WithEvents lblURL As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''lbCopyrightnote control.
    '''</summary>
    Protected WithEvents lbCopyrightnote As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ctlURL control.
    '''</summary>
    Protected WithEvents ctlURL As Global.RALRORA.Modules.DNNArticle.UrlControl

    '''<summary>
    '''trURL control.
    '''</summary>
    Protected WithEvents trURL As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblReleatedURL control.
    '''</summary>
    Protected WithEvents lblReleatedURL As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''ctlReleatedURL control.
    '''</summary>
    Protected WithEvents ctlReleatedURL As Global.DotNetNuke.UI.UserControls.UrlControl

    '''<summary>
    '''trSEO control.
    '''</summary>
    Protected WithEvents trSEO As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''dshSEO control.
    '''</summary>
    Protected WithEvents dshSEO As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblSEO control.
    '''</summary>
    Protected WithEvents tblSEO As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblSEOTitle control.
    '''</summary>
    Protected WithEvents lblSEOTitle As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtSEOTitle control.
    '''</summary>
    Protected WithEvents txtSEOTitle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblSEODescription control.
    '''</summary>
    Protected WithEvents lblSEODescription As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtSEODescription control.
    '''</summary>
    Protected WithEvents txtSEODescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblSEOKeywords control.
    '''</summary>
    Protected WithEvents lblSEOKeywords As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtSEOKeywords control.
    '''</summary>
    Protected WithEvents txtSEOKeywords As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trSecurity control.
    '''</summary>
    Protected WithEvents trSecurity As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''dshSecurity control.
    '''</summary>
    Protected WithEvents dshSecurity As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblSecurity control.
    '''</summary>
    Protected WithEvents tblSecurity As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lbViewRoles control.
    '''</summary>
    Protected WithEvents lbViewRoles As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkViewRoles control.
    '''</summary>
    Protected WithEvents chkViewRoles As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''trAttachment control.
    '''</summary>
    Protected WithEvents trAttachment As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''dshFile control.
    '''</summary>
    Protected WithEvents dshFile As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblFile control.
    '''</summary>
    Protected WithEvents tblFile As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''myFiles control.
    '''</summary>
    Protected WithEvents myFiles As Global.RALRORA.Modules.DNNArticle.ctlAttachedFile

    '''<summary>
    '''trExtraField control.
    '''</summary>
    Protected WithEvents trExtraField As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''dshExtraFields control.
    '''</summary>
    Protected WithEvents dshExtraFields As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''tblExtraFields control.
    '''</summary>
    Protected WithEvents tblExtraFields As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''myExtraField control.
    '''</summary>
    Protected WithEvents myExtraField As Global.RALRORA.Modules.DNNArticle.ctlExtraFieldList

    '''<summary>
    '''panelPage control.
    '''</summary>
    Protected WithEvents panelPage As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''myPage control.
    '''</summary>
    Protected WithEvents myPage As Global.RALRORA.Modules.DNNArticle.ctlPages

    '''<summary>
    '''panelRelated control.
    '''</summary>
    Protected WithEvents panelRelated As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''myRelatedArticles control.
    '''</summary>
    Protected WithEvents myRelatedArticles As Global.RALRORA.Modules.DNNArticle.ctlRelatedArticles

    '''<summary>
    '''panelVersions control.
    '''</summary>
    Protected WithEvents panelVersions As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lstVersions control.
    '''</summary>
    Protected WithEvents lstVersions As Global.System.Web.UI.WebControls.DataList

    '''<summary>
    '''tbPreview control.
    '''</summary>
    Protected WithEvents tbPreview As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Label10 control.
    '''</summary>
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbVersion control.
    '''</summary>
    Protected WithEvents lbVersion As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label5 control.
    '''</summary>
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbTitle control.
    '''</summary>
    Protected WithEvents lbTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label6 control.
    '''</summary>
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbDescription control.
    '''</summary>
    Protected WithEvents lbDescription As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label7 control.
    '''</summary>
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbContent control.
    '''</summary>
    Protected WithEvents lbContent As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label8 control.
    '''</summary>
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstPages control.
    '''</summary>
    Protected WithEvents lstPages As Global.System.Web.UI.WebControls.DataList

    '''<summary>
    '''Menu1 control.
    '''</summary>
    Protected WithEvents Menu1 As Global.System.Web.UI.WebControls.Menu

    '''<summary>
    '''cmdSave1 control.
    '''</summary>
    Protected WithEvents cmdSave1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdUpdate1 control.
    '''</summary>
    Protected WithEvents cmdUpdate1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdReturn1 control.
    '''</summary>
    Protected WithEvents cmdReturn1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdDelete1 control.
    '''</summary>
    Protected WithEvents cmdDelete1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''cmdMultiLanguage1 control.
    '''</summary>
    Protected WithEvents cmdMultiLanguage1 As Global.System.Web.UI.WebControls.LinkButton
End Class
