<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListBase" %>
<asp:Repeater ID="rptrIssues" runat="server" OnItemDataBound="rptrIssues_ItemDataBound">
  <ItemTemplate><div class="pf_issue"><asp:Panel ID="pnlIssueName" runat="server" /></div></ItemTemplate>
</asp:Repeater>
