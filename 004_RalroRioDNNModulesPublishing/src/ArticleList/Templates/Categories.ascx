<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListBase" %>
<asp:Repeater ID="rptrCategories" runat="server" OnItemDataBound="rptrCategories_ItemDataBound">
  <ItemTemplate><div class="pf_category"><asp:Panel ID="pnlCategoryName" runat="server" /></div></ItemTemplate>
</asp:Repeater>
