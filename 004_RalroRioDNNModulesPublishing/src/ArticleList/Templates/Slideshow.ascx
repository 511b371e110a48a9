<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListBaseSlideshow" %>
<div class="pf_slideshow"><div class="items">
<asp:Repeater ID="rptrArticles" runat="server" OnItemDataBound="rptrArticles_ItemDataBound">
  <ItemTemplate><div class="pf_slide"><img id="imgTopImage" runat="server" /><asp:Literal ID="litTitle" runat="server" /></div></ItemTemplate>
</asp:Repeater>
</div>
<div id="previousSlide" runat="server"></div><div id="pf_slideshow_tabs" runat="server"></div><div id="nextSlide" runat="server"></div><div id="divPlayPause" runat="server"></div>
</div>
