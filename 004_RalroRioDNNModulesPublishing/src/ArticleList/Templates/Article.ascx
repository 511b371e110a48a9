<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListBase" TemplateHasTags="true" TemplateHasCategories="true" TemplateHasAuthors="true" %>
<asp:Repeater ID="rptrArticle" runat="server" OnItemDataBound="rptrArticles_ItemDataBound">
  <ItemTemplate><div class="pf_article_single">
    <h2 class="pf_title"><asp:Literal ID="litTitleText" runat="server" /></h2>
    <h3 class="pf_subtitle"><asp:Literal ID="litSubtitle" runat="server" /></h3>
    <div class="pf_date"><asp:Literal ID="litDate" runat="server" /> <asp:Literal ID="litAuthor" runat="server" /></div>
    <img id="imgTopImage" runat="server" />
    <div class="pf_summary"><asp:Literal ID="litDescription" runat="server" /></div>
    <div class="pf_categories"><asp:Literal ID="litArticleCategory" runat="server" /></div>
    <div class="pf_tags"><asp:Literal ID="litArticleTags" runat="server" /></div>
    <div class="pf_counts">Views <asp:Literal ID="litArticleViews" runat="server" />, e-mailed <asp:Literal ID="litArticleEmails" runat="server" />, recommended <asp:Literal ID="litArticleRecommendations" runat="server" /></div>
  </div></ItemTemplate>
</asp:Repeater>
