<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.RssList" %>
<asp:DataList id="lst" runat="server" CssClass="DNNArticleRssList">
  <ItemTemplate><asp:HyperLink id="lnkFeed" runat="server" CssClass="Normal" NavigateUrl='<%# BuildURL((int)Eval("ItemID")) %>' Text='<%# Eval("Title") %>' /></ItemTemplate>
</asp:DataList>
