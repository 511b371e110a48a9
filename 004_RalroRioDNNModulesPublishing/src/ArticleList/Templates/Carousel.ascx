<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListBaseScrollable" %>
<div class="pf_scrollable"><div class="items">
<asp:Repeater ID="rptrArticles" runat="server" OnItemDataBound="rptrArticles_ItemDataBound">
  <ItemTemplate><div class="pf_carousel_item"><asp:Literal ID="litImage" runat="server" /><asp:Literal ID="litTitle" runat="server" /></div></ItemTemplate>
</asp:Repeater>
</div></div>
