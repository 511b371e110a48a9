<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.DNNArticle" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlArticleListBase" Src="ctlArticleListBase.ascx" %>
<asp:Panel id="panel1" runat="server">
<div class="DNNArticleToolbar">
  <asp:HyperLink id="cmdRSS" runat="server" CssClass="CommandButton" Text="RSS" />
  <asp:Label id="lbCategory" runat="server" CssClass="SubHead" resourcekey="lbCategory" />
  <asp:DropDownList id="cboCategory" runat="server" AutoPostBack="True" />
  <asp:LinkButton id="cmdNewContent" runat="server" CssClass="CommandButton" />
</div>
<dnnarticle:ctlArticleListBase id="MyArticleList" runat="server" />
<asp:Label id="lbNoCategory" runat="server" CssClass="NormalRed" resourcekey="lbNoCategory" />
<div class="DNNArticleCommands">
  <asp:LinkButton id="cmdUnApproved" runat="server" CssClass="CommandButton" resourcekey="cmdUnApproved" />
  <asp:LinkButton id="cmdMyArticles" runat="server" CssClass="CommandButton" resourcekey="cmdMyArticles" />
  <asp:LinkButton id="cmdCommentManagement" runat="server" CssClass="CommandButton" resourcekey="cmdCommentManagement" />
  <asp:LinkButton id="cmdTemplateEditor" runat="server" CssClass="CommandButton" resourcekey="cmdTemplateEditor" />
  <asp:LinkButton id="cmdMyComments" runat="server" CssClass="CommandButton" resourcekey="cmdMyComments" />
  <asp:LinkButton id="cmdCommentsofMyArticle" runat="server" CssClass="CommandButton" resourcekey="cmdCommentsofMyArticle" />
</div>
</asp:Panel>
<asp:Panel id="panelContent" runat="server" CssClass="DNNArticleCommands">
  <asp:LinkButton id="cmdCategoryList" runat="server" CssClass="CommandButton" resourcekey="cmdCategoryList" />
  <asp:LinkButton id="cmdArticleList" runat="server" CssClass="CommandButton" resourcekey="cmdArticleList" />
  <asp:LinkButton id="cmdTagList" runat="server" CssClass="CommandButton" resourcekey="cmdTagList" />
  <asp:LinkButton id="cmdExtraFields" runat="server" CssClass="CommandButton" resourcekey="cmdExtraFields" />
</asp:Panel>
