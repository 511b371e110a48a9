<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.Settings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="dnnarticle" TagName="TemplateSelector" Src="TemplateSelector.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="RssSettings" Src="RssSettings.ascx" %>
<table id="Table1" runat="server">
  <tr><td>
    <dnn:SectionHeadControl id="dshGeneral" runat="server" />
  </td></tr>
</table>
<table id="tblGeneral" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTabs" runat="server" />
    <asp:DropDownList id="cboTabs" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEditTab" runat="server" />
    <asp:DropDownList id="cboEditTabs" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTagCloudModule" runat="server" />
    <asp:DropDownList id="cboTagCloudModule" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbPageSize" runat="server" />
    <asp:TextBox id="txtPageSize" runat="server" />
    <asp:RangeValidator id="RangeValidator2" runat="server" ControlToValidate="txtPageSize" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnablePage" runat="server" />
    <asp:CheckBox id="chkEnablePage" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbDisplayCategory" runat="server" />
    <asp:CheckBox id="chkDisplayCategory" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblDisplayAll" runat="server" />
    <asp:CheckBox id="chkDisplayAll" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblDisplayAllArticles" runat="server" />
    <asp:DropDownList id="cboDisplayArticles" runat="server"><asp:ListItem Value="1">Published and not expired</asp:ListItem><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="2">Expired</asp:ListItem><asp:ListItem Value="3">Not published yet</asp:ListItem><asp:ListItem Value="4">Not expired</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblRepeatLayout" runat="server" />
    <asp:DropDownList id="cboRepeatLayout" runat="server"><asp:ListItem Value="0">Table</asp:ListItem><asp:ListItem Value="1">Flow</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbCheckPermission" runat="server" />
    <asp:CheckBox id="chkCheckPermission" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblShowMyArticles" runat="server" />
    <asp:CheckBox id="chkShowMyArticles" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbNumber" runat="server" />
    <asp:TextBox id="txtNumber" runat="server" />
    <asp:RangeValidator id="Rangevalidator11" runat="server" ControlToValidate="txtNumber" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRepeatColumn" runat="server" />
    <asp:TextBox id="txtRepeatColumn" runat="server" />
    <asp:RangeValidator id="RangeValidator4" runat="server" ControlToValidate="txtRepeatColumn" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRepeatDirection" runat="server" />
    <asp:DropDownList id="cboRepeatDirection" runat="server"><asp:ListItem Value="1">Vertical</asp:ListItem><asp:ListItem Value="0">Horizontal</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbShowEditIcon" runat="server" />
    <asp:CheckBox id="chkShowEditIcon" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbPageControlType" runat="server" />
    <asp:DropDownList id="cboPageControlType" runat="server"><asp:ListItem Value="0">Postback</asp:ListItem><asp:ListItem Value="2">Links</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableRSS" runat="server" />
    <asp:CheckBox id="chkEnableRSS" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbOrderField" runat="server" />
    <asp:DropDownList id="cboOrderField" runat="server"><asp:ListItem Value="PublishDate">Publish date</asp:ListItem><asp:ListItem Value="CreatedDate">Created date</asp:ListItem><asp:ListItem Value="UpdateDate">Update date</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="ViewOrder">View order</asp:ListItem><asp:ListItem Value="Clicks">Clicks</asp:ListItem><asp:ListItem Value="CommentNumber">Comments</asp:ListItem><asp:ListItem Value="Rating">Rating</asp:ListItem></asp:DropDownList>
    <asp:DropDownList id="cboOrder" runat="server"><asp:ListItem Value="DESC">Descending</asp:ListItem><asp:ListItem Value="ASC">Ascending</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbShowFeaturedFirst" runat="server" />
    <asp:CheckBox id="chkShowFeaturedFirst" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbSEOFriendly" runat="server" />
    <asp:CheckBox id="chkSEOFriendly" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblURL" runat="server" />
    <asp:DropDownList id="ddlDirectory" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblShowMeToAdminOnly" runat="server" />
    <asp:CheckBox id="chkShowMeToAdminOnly" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTrackLinkClicks" runat="server" />
    <asp:CheckBox id="chkTrackLinkClicks" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRefreshTrackURL" runat="server" />
    <asp:CheckBox id="chkRefreshTrackURL" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbShowMeToRoles" runat="server" />
    <asp:CheckBoxList id="chkShowMeToRoles" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbFilterjavascript" runat="server" />
    <asp:CheckBox id="chkFilterjavascript" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblTemplate" runat="server" />
    <dnnarticle:TemplateSelector id="ctlTemplateSelector" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbHeaderTemplate" runat="server" />
    <dnnarticle:TemplateSelector id="ctlHeaderTemplateSelector" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbFooterTemplate" runat="server" />
    <dnnarticle:TemplateSelector id="ctlFooterTemplateSelector" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblCSS" runat="server" />
    <asp:DropDownList id="ddlCSS" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTokenUser" runat="server" />
    <asp:CheckBox id="chkTokenUser" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTextofNewContent" runat="server" />
    <asp:TextBox id="txtTextofNewContent" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbReplaceArticleWith" runat="server" />
    <asp:TextBox id="txtReplaceArticleWith" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbReplaceArticlesWith" runat="server" />
    <asp:TextBox id="txtReplaceArticlesWith" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbReplaceCategoryWith" runat="server" />
    <asp:TextBox id="txtReplaceCategoryWith" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbReplaceCategoriesWith" runat="server" />
    <asp:TextBox id="txtReplaceCategoriesWith" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbSearchIndexNumber" runat="server" />
    <asp:TextBox id="txtSearchIndexNumber" runat="server" />
    <asp:RangeValidator id="Rangevalidator7" runat="server" ControlToValidate="txtSearchIndexNumber" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    <dnn:SectionHeadControl id="dshDetailView" runat="server" />
    </div>
  </td></tr>
</table>
<table id="tblDetailView" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblViewTemplate" runat="server" />
    <dnnarticle:TemplateSelector id="ctlViewTemplateSelector" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRelatedArticleTemplate" runat="server" />
    <dnnarticle:TemplateSelector id="ctlRelatedArticlesTemplate" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbPageTemplate" runat="server" />
    <asp:DropDownList id="cboPageTemplate" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbShowContentToPages" runat="server" />
    <asp:CheckBox id="chkShowContentToPages" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAttachmentTemplate" runat="server" />
    <asp:TextBox id="txtAttachmentTemplate" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblHideAttachedFileURL" runat="server" />
    <asp:CheckBox id="chkHideAttachedFileURL" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblEnablePrint" runat="server" />
    <asp:CheckBox id="chkEnablePrint" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRelatedArticleLabelText" runat="server" />
    <asp:TextBox id="txtRelatedArticleLabelText" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRelatedArticleLabelCSS" runat="server" />
    <asp:TextBox id="txtRelatedArticleLabelCSS" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRelatedArticleListCSS" runat="server" />
    <asp:TextBox id="txtRelatedArticleListCSS" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRelatedArticleListRepeatColumn" runat="server" />
    <asp:TextBox id="txtRelatedArticleListRepeatColumn" runat="server" />
    <asp:RangeValidator id="RangeValidator3" runat="server" ControlToValidate="txtRelatedArticleListRepeatColumn" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRelatedArticleListRepeatDirection" runat="server" />
    <asp:DropDownList id="cboRelatedArticleListRepeatDirection" runat="server"><asp:ListItem Value="1">Vertical</asp:ListItem><asp:ListItem Value="0">Horizontal</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbRelatedArticleListRepeatLayout" runat="server" />
    <asp:DropDownList id="cboRelatedArticleListRepeatLayout" runat="server"><asp:ListItem Value="0">Table</asp:ListItem><asp:ListItem Value="1">Flow</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAttachmentLabelText" runat="server" />
    <asp:TextBox id="txtAttachmentLabelText" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAttachmentLabelCSS" runat="server" />
    <asp:TextBox id="txtAttachmentLabelCSS" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAttachmentListCSS" runat="server" />
    <asp:TextBox id="txtAttachmentListCSS" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAttachmentListRepeatColumn" runat="server" />
    <asp:TextBox id="txtAttachementListRepeatColumn" runat="server" />
    <asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="txtAttachementListRepeatColumn" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAttachmentListRepeatDirection" runat="server" />
    <asp:DropDownList id="cboAttachmentListRepeatDirection" runat="server"><asp:ListItem Value="1">Vertical</asp:ListItem><asp:ListItem Value="0">Horizontal</asp:ListItem></asp:DropDownList>
    <dnn:SectionHeadControl id="dshEmailNotification" runat="server" />
    </div>
  </td></tr>
</table>
<table id="tblEmailNotification" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEmailAlert" runat="server" />
    <asp:CheckBox id="chkEmailAlert" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbCommentFromEmailAddress" runat="server" />
    <asp:TextBox id="txtCommentFromEmailAddress" runat="server" />
    <asp:RegularExpressionValidator id="RegularExpressionValidator2" runat="server" ControlToValidate="txtCommentFromEmailAddress" ValidationExpression="[^@\s;,]+@[^@\s;,]+" Display="Dynamic" ErrorMessage="*" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEmail" runat="server" />
    <asp:TextBox id="txtEmail" runat="server" />
    <asp:RegularExpressionValidator id="RegularExpressionValidator1" runat="server" ControlToValidate="txtEmail" ValidationExpression="[^@\s;,]+@[^@\s;,]+(\s*[;,]\s*[^@\s;,]+@[^@\s;,]+)*" Display="Dynamic" ErrorMessage="*" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEmailSubject" runat="server" />
    <asp:TextBox id="txtEmailSubject" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEmailTemplate" runat="server" />
    <dnnarticle:TemplateSelector id="ctlEmailTemplateSelector" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbNewArticleEmailSubjectToAuthor" runat="server" />
    <asp:TextBox id="txtNewArticleEmailSubjectToAuthor" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbNewArticleEmailTemplateToAuthor" runat="server" />
    <asp:TextBox id="txtNewArticleEmailTemplateToAuthor" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbApprovedArticleEmailSubjectToAuthor" runat="server" />
    <asp:TextBox id="txtApprovedArticleEmailSubjectToAuthor" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbApprovedArticleEmailTemplateToAuthor" runat="server" />
    <asp:TextBox id="txtApprovedArticleEmailTemplateToAuthor" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbSubScribeRole" runat="server" />
    <asp:DropDownList id="cboSubScribeRole" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbScribeEmailSubject" runat="server" />
    <asp:TextBox id="txtScribeEmailSubject" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbScribeEmailTemplate" runat="server" />
    <asp:TextBox id="txtScribeEmailTemplate" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    <dnn:SectionHeadControl id="dshSecurity" runat="server" />
    </div>
  </td></tr>
</table>
<table id="tblSecurity" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAutoApproved" runat="server" />
    <asp:CheckBox id="chkAutoApproved" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAuthorCanEdit" runat="server" />
    <asp:CheckBox id="chkAuthorCanEdit" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbContentManagementRoles" runat="server" />
    <asp:CheckBoxList id="chkContentManagementRoles" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbLayoutDesignerRoles" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbCommentEmailAddress" runat="server" />
    <asp:TextBox id="txtCommentEmailAddress" runat="server" />
    <asp:RegularExpressionValidator id="valCommentEmailAddress" runat="server" ControlToValidate="txtCommentEmailAddress" ValidationExpression="[^@\s;,]+@[^@\s;,]+" Display="Dynamic" ErrorMessage="*" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableCommentEmailAlertToAuthor" runat="server" />
    <asp:CheckBox id="chkEnalbeCommentEmailAlertToAuthor" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbCommentEmailSubject" runat="server" />
    <asp:TextBox id="txtCommentEmailSubject" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbCommentEmailTemplate" runat="server" />
    <asp:TextBox id="txtCommentEmailTemplate" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbCommentRoles" runat="server" />
    <asp:CheckBoxList id="chkCommentRoles" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbApproveCommentRoles" runat="server" />
    <asp:CheckBoxList id="chkApproveCommentRoles" runat="server" />
    </div>
  </td></tr>
  <tr id="trMultiLanguage" runat="server"><td>
    <dnn:SectionHeadControl id="dshMultiLanguage" runat="server" />
  </td></tr>
</table>
<table id="tbMultilanguage" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableMultiLanguage" runat="server" />
    <asp:CheckBox id="chkEnableMultiLanguage" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbMultiLanguageEditorPage" runat="server" />
    <asp:DropDownList id="cboMultiLanguageEditorPage" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbDefaultLanguage" runat="server" />
    <asp:DropDownList id="cboDefaultLanguage" runat="server" />
    </div>
  </td></tr>
  <tr id="trIntegratedWithActiveSocialJournal" runat="server"><td>
    <dnn:SectionHeadControl id="dshActiveSocial" runat="server" />
  </td></tr>
</table>
<table id="tbActiveSocial" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbIntegrateWithActiveSocialJournal" runat="server" />
    <asp:CheckBox id="chkIntegrateWithActiveSocialJournal" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbGUIDCreateArticle" runat="server" />
    <asp:TextBox id="txtGUIDCreateArticle" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbSecuritySettings" runat="server" />
    <asp:DropDownList id="cboSecuritySettings" runat="server"><asp:ListItem Value="E">Everyone</asp:ListItem><asp:ListItem Value="C">Community</asp:ListItem><asp:ListItem Value="F">Friends</asp:ListItem><asp:ListItem Value="U">Private</asp:ListItem></asp:DropDownList>
    <asp:CheckBoxList id="chkLayoutDesignerRoles" runat="server" />
    <dnn:SectionHeadControl id="dshEdit" runat="server" />
    </div>
  </td></tr>
</table>
<table id="tblEdit" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowPage" runat="server" />
    <asp:CheckBox id="chkAllowPage" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTagEnter" runat="server" />
    <asp:DropDownList id="cboTatEnter" runat="server"><asp:ListItem Value="0">Check list</asp:ListItem><asp:ListItem Value="1">Text box</asp:ListItem><asp:ListItem Value="2">Both</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTagNumber" runat="server" />
    <asp:TextBox id="txtTagNumber" runat="server" />
    <asp:RangeValidator id="RangeValidator6" runat="server" ControlToValidate="txtTagNumber" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTagSpliter" runat="server" />
    <asp:DropDownList id="cboTagSpliter" runat="server"><asp:ListItem Value=",">,</asp:ListItem><asp:ListItem Value=";">;</asp:ListItem></asp:DropDownList>
    <asp:TextBox id="txtTagSpliter" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowRelatedArticle" runat="server" />
    <asp:CheckBox id="chkAllowRelatedArticle" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowSetPermission" runat="server" />
    <asp:CheckBox id="chkAllowSetPermission" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowAttachment" runat="server" />
    <asp:CheckBox id="chkAllowAttachment" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllUserSelecteFile" runat="server" />
    <asp:CheckBox id="chkAllUserSelecteFile" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowSEO" runat="server" />
    <asp:CheckBox id="chkAllowSEO" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAutoFillSEOField" runat="server" />
    <asp:CheckBox id="chkAutoFillSEOField" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAutoUpdateSEOField" runat="server" />
    <asp:CheckBox id="chkAutoUpdateSEOField" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbSEOTitleTemplate" runat="server" />
    <asp:TextBox id="txtSEOTitleTemplate" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbSEODescriptionTemplate" runat="server" />
    <asp:TextBox id="txtSEODescriptionTemplate" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowImage" runat="server" />
    <asp:CheckBox id="chkAllowImage" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowRelatedURL" runat="server" />
    <asp:CheckBox id="chkAllowRelatedURL" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowExtraField" runat="server" />
    <asp:CheckBox id="chkAllowExtraField" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbTemplateArticleID" runat="server" />
    <asp:TextBox id="txtTemplateArticleID" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbDefaultContentTemplate" runat="server" />
    <asp:TextBox id="txtDefaultContentTemplate" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAllowVersion" runat="server" />
    <asp:CheckBox id="chkAllowVersion" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbMaxVersionNumber" runat="server" />
    <asp:TextBox id="txtMaxVersionNumber" runat="server" />
    <asp:RangeValidator id="RangeValidator5" runat="server" ControlToValidate="txtMaxVersionNumber" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbUsingAdminSkin" runat="server" />
    <asp:CheckBox id="chkUsingAdminSkin" runat="server" />
    <dnn:SectionHeadControl id="dshS3" runat="server" />
    </div>
  </td></tr>
</table>
<table id="tblS3" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableS3" runat="server" />
    <asp:CheckBox id="chkEnableS3" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAccessKey" runat="server" />
    <asp:TextBox id="txtAccessKey" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbSecurityKey" runat="server" />
    <asp:TextBox id="txtSecurityKey" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbBulk" runat="server" />
    <asp:TextBox id="txtBulk" runat="server" />
    <dnnarticle:RssSettings id="RssSettings" runat="server" />
    <dnn:SectionHeadControl id="dshComment" runat="server" />
    </div>
  </td></tr>
</table>
<table id="tblComment" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableRating" runat="server" />
    <asp:CheckBox id="chkEnableRating" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableComment" runat="server" />
    <asp:CheckBox id="chkEnableComment" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbAutoapprovecomment" runat="server" />
    <asp:CheckBox id="chkAutoapprovecomment" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbExpandComment" runat="server" />
    <asp:CheckBox id="chkExpandComment" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbMultiRating" runat="server" />
    <asp:CheckBox id="chkMultiRating" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbMultiComment" runat="server" />
    <asp:CheckBox id="chkMultiComment" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableCaptcha" runat="server" />
    <asp:CheckBox id="chkEnableCaptcha" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbDisableCaptchaForLoginUser" runat="server" />
    <asp:CheckBox id="chkDisableCaptchaForLoginUser" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbCommentTemplate" runat="server" />
    <dnnarticle:TemplateSelector id="ctlCommentTemplateSelector" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbEnableCommentEmailAlert" runat="server" />
    <asp:CheckBox id="chkEnalbeCommentEmailAlert" runat="server" />
    </div>
  </td></tr>
</table>
