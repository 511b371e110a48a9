<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListBase" TemplateHasTags="true" TemplateHasCategories="true" TemplateHasAuthors="true" TemplateHasIssues="true" %>
<%@ Register TagPrefix="pf" TagName="Paging" Src="~/DesktopModules/RalroRioPublish/Resources/controls/PagingControl.ascx" %>
<asp:Label ID="lblMessage" runat="server" />
<asp:Repeater ID="rptrArticles" runat="server" OnItemDataBound="rptrArticles_ItemDataBound">
  <ItemTemplate><div class="pf_article">
    <h3 class="pf_title"><asp:Literal ID="litTitle" runat="server" /></h3>
    <div class="pf_date"><asp:Literal ID="litDate" runat="server" /> <asp:Literal ID="litAuthor" runat="server" /></div>
    <asp:Literal ID="litImage" runat="server" />
    <div class="pf_summary"><asp:Literal ID="litDescription" runat="server" /></div>
    <div class="pf_categories"><asp:Literal ID="litArticleCategory" runat="server" /></div>
    <div class="pf_tags"><asp:Literal ID="litArticleTags" runat="server" /></div>
    <div class="pf_issues"><asp:Literal ID="litArticleIssues" runat="server" /></div>
    <asp:HyperLink ID="hyplnk_ReadFullArticle" runat="server" />
  </div></ItemTemplate>
</asp:Repeater>
<pf:Paging ID="pfPagingControl" runat="server" PagingQueryParameterName="CurrentPage" CssClassCurrentPage="pf_current" />
<asp:HyperLink ID="linkRSS" runat="server" Text="RSS" />
