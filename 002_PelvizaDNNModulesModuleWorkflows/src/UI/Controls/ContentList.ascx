<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ContentList" %>
<asp:Panel id="pnlContentList" runat="server">
  <asp:GridView id="grdContentList" runat="server" AutoGenerateColumns="false" CssClass="Normal" EmptyDataText="No content yet.">
    <Columns>
      <asp:HyperLinkField HeaderText="Content" DataTextField="Title" DataNavigateUrlFields="Url" />
      <asp:BoundField HeaderText="Status" DataField="LocalizedStatus" />
      <asp:BoundField HeaderText="Version" DataField="Version" />
      <asp:BoundField HeaderText="Author" DataField="AuthorUserName" />
      <asp:BoundField HeaderText="Updated" DataField="LastUpdate" DataFormatString="{0:d}" />
    </Columns>
  </asp:GridView>
  <asp:HyperLink id="lnkApproveContents" runat="server" CssClass="CommandButton" Text="Contents awaiting approval" />
  <asp:HyperLink id="lnkListSettings" runat="server" CssClass="CommandButton" Text="Settings of the list" />
</asp:Panel>
