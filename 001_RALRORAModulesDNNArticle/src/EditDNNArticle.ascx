<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.EditDNNArticle" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlChangeAuthor" Src="ctlChangeAuthor.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="AutoCompleteBySeparator" Src="AutoCompleteBySeparator.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="UrlControl" Src="UrlControl.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlAttachedFile" Src="ctlAttachedFile.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlExtraFieldList" Src="ctlExtraFieldList.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlPages" Src="ctlPages.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlRelatedArticles" Src="ctlRelatedArticles.ascx" %>
<asp:Panel id="EditPanel" runat="server">
<asp:Menu id="mnEdit" runat="server" Orientation="Horizontal" RenderingMode="Table" CssClass="DNNArticleEditMenu">
  <Items>
    <asp:MenuItem Text="Article" Value="0" Selected="true" />
    <asp:MenuItem Text="Pages" Value="1" />
    <asp:MenuItem Text="RelatedArticles" Value="2" />
    <asp:MenuItem Text="Versions" Value="3" />
  </Items>
</asp:Menu>
<div class="DNNArticleEditCommands">
  <asp:LinkButton id="cmdSave" runat="server" CssClass="CommandButton" resourcekey="cmdSave" />
  <asp:LinkButton id="cmdUpdate" runat="server" CssClass="CommandButton" resourcekey="cmdUpdate" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="false" />
  <asp:LinkButton id="cmdDelete" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" CausesValidation="false" />
  <asp:LinkButton id="cmdMultiLanguage" runat="server" CssClass="CommandButton" resourcekey="cmdMultiLanguage" CausesValidation="false" />
</div>
<asp:Panel id="panelArticle" runat="server">
<table id="Table1" runat="server" class="DNNArticleEdit">
  <tr><td><dnn:LabelControl id="lblTitle" runat="server" ControlName="txtTitle" /></td>
    <td><asp:TextBox id="txtTitle" runat="server" Columns="60" />
      <asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtTitle" Display="Dynamic" CssClass="NormalRed" resourcekey="valTitle" ErrorMessage="Title is required" /></td></tr>
  <tr id="trArticleID" runat="server"><td><dnn:LabelControl id="lblID" runat="server" /></td><td><asp:Label id="lbID" runat="server" /></td></tr>
  <tr id="trAuthorID" runat="server"><td><dnn:LabelControl id="lblAuthorID" runat="server" /></td><td><dnnarticle:ctlChangeAuthor id="myChangeAuthor" runat="server" /></td></tr>
  <tr><td><asp:Label id="lbCategories" runat="server" CssClass="SubHead" resourcekey="lbCategories" /></td>
    <td><asp:TreeView id="tvCategory" runat="server" ShowCheckBoxes="All" ShowLines="true" /></td></tr>
  <tr><td colspan="2"><dnn:SectionHeadControl id="dshCategories" runat="server" Section="tblCategory" ResourceKey="dshCategories" Text="Tags" />
    <table id="tblCategory" runat="server"><tr>
      <td id="tdTagCheckBox" runat="server"><asp:CheckBoxList id="chkTagsList" runat="server" RepeatColumns="4" RepeatDirection="Horizontal" /></td>
      <td id="tdTagTextBox" runat="server"><asp:Label id="Label3" runat="server" CssClass="SubHead" resourcekey="Tags" /> <dnnarticle:AutoCompleteBySeparator id="ats" runat="server" /></td>
    </tr></table></td></tr>
  <tr><td><dnn:LabelControl id="plPublishDate" runat="server" ControlName="txtPublishDate" /></td>
    <td><asp:TextBox id="txtPublishDate" runat="server" Columns="12" /> <asp:HyperLink id="cmdCalendar" runat="server" CssClass="CommandButton" resourcekey="Calendar" Text="Calendar" />
      <asp:CompareValidator id="valPublishDate" runat="server" ControlToValidate="txtPublishDate" Operator="DataTypeCheck" Type="Date" Display="Dynamic" CssClass="NormalRed" ErrorMessage="Invalid date" resourcekey="valPublishDate" />
      <asp:Label id="Label1" runat="server" resourcekey="Time" Text="Time" /> <asp:TextBox id="txtPublishTime" runat="server" Columns="5" />
      <asp:RegularExpressionValidator id="RegularExpressionValidator1" runat="server" ControlToValidate="txtPublishTime" ValidationExpression="^([01]?\d|2[0-3]):[0-5]\d$" Display="Dynamic" CssClass="NormalRed" ErrorMessage="hh:mm" /></td></tr>
  <tr><td><dnn:LabelControl id="plExpireDate" runat="server" ControlName="txtExpireDate" /></td>
    <td><asp:TextBox id="txtExpireDate" runat="server" Columns="12" /> <asp:HyperLink id="cmdCalendar2" runat="server" CssClass="CommandButton" resourcekey="Calendar" Text="Calendar" />
      <asp:CompareValidator id="valExpireDate" runat="server" ControlToValidate="txtExpireDate" Operator="DataTypeCheck" Type="Date" Display="Dynamic" CssClass="NormalRed" ErrorMessage="Invalid date" resourcekey="valExpireDate" />
      <asp:Label id="Label2" runat="server" resourcekey="Time" Text="Time" /> <asp:TextBox id="txtExpireTime" runat="server" Columns="5" />
      <asp:RegularExpressionValidator id="RegularExpressionValidator2" runat="server" ControlToValidate="txtExpireTime" ValidationExpression="^([01]?\d|2[0-3]):[0-5]\d$" Display="Dynamic" CssClass="NormalRed" ErrorMessage="hh:mm" /></td></tr>
  <tr><td><dnn:LabelControl id="lblContent" runat="server" ControlName="txtContent" /></td><td><dnn:TextEditor id="txtContent" runat="server" Columns="80" Rows="15" /></td></tr>
  <tr><td><dnn:LabelControl id="lblSummary" runat="server" ControlName="ctlSummary" /></td><td><dnn:TextEditor id="ctlSummary" runat="server" Columns="80" Rows="5" /></td></tr>
  <tr><td><dnn:LabelControl id="lbKeyWords" runat="server" ControlName="txtKeyWords" /></td><td><asp:TextBox id="txtKeyWords" runat="server" Columns="60" /></td></tr>
  <tr><td><dnn:LabelControl id="lblViewOrder" runat="server" ControlName="txtViewOrder" /></td>
    <td><asp:TextBox id="txtViewOrder" runat="server" Columns="5" />
      <asp:CompareValidator id="CompareValidator1" runat="server" ControlToValidate="txtViewOrder" Operator="DataTypeCheck" Type="Integer" Display="Dynamic" CssClass="NormalRed" ErrorMessage="Number" /></td></tr>
  <tr><td><dnn:LabelControl id="lblFeatured" runat="server" ControlName="chkFeatured" /></td><td><asp:CheckBox id="chkFeatured" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lblIsApproved" runat="server" ControlName="chkApproved" /></td><td><asp:CheckBox id="chkApproved" runat="server" /></td></tr>
  <tr id="trImageAndURL" runat="server"><td colspan="2"><dnn:SectionHeadControl id="dshURL" runat="server" Section="tblURL" ResourceKey="dshURL" Text="Image and link" />
    <table id="tblURL" runat="server">
      <tr id="trImage" runat="server"><td><dnn:LabelControl id="lblURL" runat="server" /></td><td><asp:Label id="lbCopyrightnote" runat="server" resourcekey="lbCopyrightnote" /><dnnarticle:UrlControl id="ctlURL" runat="server" /></td></tr>
      <tr id="trURL" runat="server"><td><dnn:LabelControl id="lblReleatedURL" runat="server" /></td><td><dnn:UrlControl id="ctlReleatedURL" runat="server" /></td></tr>
    </table></td></tr>
  <tr id="trSEO" runat="server"><td colspan="2"><dnn:SectionHeadControl id="dshSEO" runat="server" Section="tblSEO" ResourceKey="dshSEO" Text="SEO" IsExpanded="false" />
    <table id="tblSEO" runat="server">
      <tr><td><dnn:LabelControl id="lblSEOTitle" runat="server" /></td><td><asp:TextBox id="txtSEOTitle" runat="server" Columns="60" /></td></tr>
      <tr><td><dnn:LabelControl id="lblSEODescription" runat="server" /></td><td><asp:TextBox id="txtSEODescription" runat="server" Columns="60" TextMode="MultiLine" Rows="3" /></td></tr>
      <tr><td><dnn:LabelControl id="lblSEOKeywords" runat="server" /></td><td><asp:TextBox id="txtSEOKeywords" runat="server" Columns="60" /></td></tr>
    </table></td></tr>
  <tr id="trSecurity" runat="server"><td colspan="2"><dnn:SectionHeadControl id="dshSecurity" runat="server" Section="tblSecurity" ResourceKey="dshSecurity" Text="Security" />
    <table id="tblSecurity" runat="server">
      <tr><td><dnn:LabelControl id="lbViewRoles" runat="server" /></td><td><asp:CheckBoxList id="chkViewRoles" runat="server" RepeatColumns="4" RepeatDirection="Horizontal" /></td></tr>
    </table></td></tr>
  <tr id="trAttachment" runat="server"><td colspan="2"><dnn:SectionHeadControl id="dshFile" runat="server" Section="tblFile" ResourceKey="dshFile" Text="Attachments" />
    <table id="tblFile" runat="server"><tr><td><dnnarticle:ctlAttachedFile id="myFiles" runat="server" /></td></tr></table></td></tr>
  <tr id="trExtraField" runat="server"><td colspan="2"><dnn:SectionHeadControl id="dshExtraFields" runat="server" Section="tblExtraFields" ResourceKey="dshExtraFields" Text="Extra fields" />
    <table id="tblExtraFields" runat="server"><tr><td><dnnarticle:ctlExtraFieldList id="myExtraField" runat="server" /></td></tr></table></td></tr>
</table>
</asp:Panel>
<asp:Panel id="panelPage" runat="server"><dnnarticle:ctlPages id="myPage" runat="server" /></asp:Panel>
<asp:Panel id="panelRelated" runat="server"><dnnarticle:ctlRelatedArticles id="myRelatedArticles" runat="server" /></asp:Panel>
<asp:Panel id="panelVersions" runat="server">
  <asp:DataList id="lstVersions" runat="server" CssClass="DNNArticleVersions">
    <ItemTemplate>
      <%# Eval("VersionNumber") %> <%# Eval("CreatedDate") %>
      <asp:LinkButton id="cView" runat="server" CommandName="view" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="View" />
      <asp:LinkButton id="cRollBack" runat="server" CommandName="rollback" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="Rollback" />
      <asp:LinkButton id="cDelete" runat="server" CommandName="delete" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="Delete" />
    </ItemTemplate>
  </asp:DataList>
  <table id="tbPreview" runat="server" visible="false" class="DNNArticleVersionPreview">
    <tr><td><asp:Label id="Label10" runat="server" resourcekey="Version" Text="Version" /></td><td><asp:Label id="lbVersion" runat="server" /></td></tr>
    <tr><td><asp:Label id="Label5" runat="server" resourcekey="Title" Text="Title" /></td><td><asp:Label id="lbTitle" runat="server" /></td></tr>
    <tr><td><asp:Label id="Label6" runat="server" resourcekey="Summary" Text="Summary" /></td><td><asp:Label id="lbDescription" runat="server" /></td></tr>
    <tr><td><asp:Label id="Label7" runat="server" resourcekey="Content" Text="Content" /></td><td><asp:Label id="lbContent" runat="server" /></td></tr>
    <tr><td><asp:Label id="Label8" runat="server" resourcekey="Pages" Text="Pages" /></td>
      <td><asp:DataList id="lstPages" runat="server"><ItemTemplate><asp:Label id="lblPageTitle" runat="server" Text='<%# Eval("Title") %>' /> <asp:Label id="lblPageContent" runat="server" Text='<%# Eval("Content") %>' /></ItemTemplate></asp:DataList></td></tr>
  </table>
</asp:Panel>
<asp:Menu id="Menu1" runat="server" Orientation="Horizontal" RenderingMode="Table" CssClass="DNNArticleEditMenu">
  <Items>
    <asp:MenuItem Text="Article" Value="0" Selected="true" />
    <asp:MenuItem Text="Pages" Value="1" />
    <asp:MenuItem Text="RelatedArticles" Value="2" />
    <asp:MenuItem Text="Versions" Value="3" />
  </Items>
</asp:Menu>
<div class="DNNArticleEditCommands">
  <asp:LinkButton id="cmdSave1" runat="server" CssClass="CommandButton" resourcekey="cmdSave" />
  <asp:LinkButton id="cmdUpdate1" runat="server" CssClass="CommandButton" resourcekey="cmdUpdate" />
  <asp:LinkButton id="cmdReturn1" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="false" />
  <asp:LinkButton id="cmdDelete1" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" CausesValidation="false" />
  <asp:LinkButton id="cmdMultiLanguage1" runat="server" CssClass="CommandButton" resourcekey="cmdMultiLanguage" CausesValidation="false" />
</div>
<asp:ValidationSummary id="ValidationSummary1" runat="server" CssClass="NormalRed" />
</asp:Panel>
