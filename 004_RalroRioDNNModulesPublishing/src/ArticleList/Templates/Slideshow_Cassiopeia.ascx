<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListBaseSlideshow1" %>
<div id="showcase" class="showcase">
<asp:Repeater ID="rptrArticles" runat="server" OnItemDataBound="rptrArticles_ItemDataBound">
  <ItemTemplate><div class="showcase-slide"><div class="showcase-content"><img id="imgTopImage" runat="server" /></div><div class="showcase-caption"><asp:Literal ID="litTitle" runat="server" /></div></div></ItemTemplate>
</asp:Repeater>
</div>
<asp:Literal ID="LitThumbnailsPosition" runat="server" Text="outside-last" Visible="false" /><asp:Literal ID="LitThumbnailsDirection" runat="server" Text="horizontal" Visible="false" />
