<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ViewArticleSettings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlArticleSource" Src="ctlArticleSource.ascx" %>
<%@ Register TagPrefix="dnnarticle" TagName="TemplateSelector" Src="TemplateSelector.ascx" %>
<table class="DNNArticleSettings">
  <tr><td><asp:Label id="lbType" runat="server" CssClass="SubHead" resourcekey="lbType" Text="Article to show" /></td>
    <td><asp:DropDownList id="cboType" runat="server" AutoPostBack="True">
      <asp:ListItem Value="0" resourcekey="ShowPassIn">The article passed in (?ArticleID)</asp:ListItem>
      <asp:ListItem Value="1" resourcekey="ShowExisting">A fixed article</asp:ListItem>
      <asp:ListItem Value="2" resourcekey="ShowRecent">The newest article</asp:ListItem>
      <asp:ListItem Value="3" resourcekey="ShowExistingByDefault">The article passed in, else a fixed one</asp:ListItem>
      <asp:ListItem Value="4" resourcekey="showRecentByDefault">The article passed in, else the newest</asp:ListItem>
    </asp:DropDownList> <asp:CheckBox id="chkKeepPassInID" runat="server" resourcekey="chkKeepPassInID" Text="Remember the article passed in" /></td></tr>
  <tr id="trArticle" runat="server"><td><dnn:LabelControl id="lblModule" runat="server" /> <dnn:LabelControl id="lblArticle" runat="server" /></td>
    <td><asp:DropDownList id="cboModule" runat="server" AutoPostBack="True" /><br /><asp:ListBox id="lstArticles" runat="server" Rows="6" /></td></tr>
  <tr><td colspan="2"><dnnarticle:ctlArticleSource id="ctlSource" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbRedirectPage" runat="server" /></td><td><asp:DropDownList id="cboRedirectPage" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbDisableSEO" runat="server" /></td><td><asp:CheckBox id="chkDisableSEO" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbDisableRating" runat="server" /></td><td><asp:CheckBox id="chkDisableRating" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbDisableComment" runat="server" /></td><td><asp:CheckBox id="chkDisableComment" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lblCSS" runat="server" /></td><td><asp:DropDownList id="ddlCSS" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbUseMainModuleTemplate" runat="server" /></td><td><asp:CheckBox id="chkUseMainModuleTemplate" runat="server" AutoPostBack="True" /></td></tr>
  <tr id="trViewTemplate" runat="server"><td><dnn:LabelControl id="lblViewTemplate" runat="server" /></td><td><dnnarticle:TemplateSelector id="ctlViewTemplateSelector" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbShowTitle" runat="server" /></td><td><asp:CheckBox id="chkShowArticleTitle" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbShowExpiredArticle" runat="server" /></td><td><asp:CheckBox id="chkShowExpiredArticle" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lbCheckPermission" runat="server" /></td><td><asp:CheckBox id="chkCheckPermission" runat="server" /></td></tr>
</table>
