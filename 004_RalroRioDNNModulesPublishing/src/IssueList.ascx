<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.IssueListBase" %>
<asp:Repeater ID="IssuePreview_Repeater" runat="server" OnItemDataBound="IssuePreview_Repeater_ItemDataBound">
  <ItemTemplate><div class="pf_issue_preview"><asp:Panel ID="pnl_CoverStory" runat="server" /></div></ItemTemplate>
</asp:Repeater>
