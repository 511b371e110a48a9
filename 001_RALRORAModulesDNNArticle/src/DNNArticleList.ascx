<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.DNNArticleList" %>
<table id="tbCatalog" runat="server" class="DNNArticleBulkList">
  <tr><td><asp:Label id="lbCategory" runat="server" CssClass="SubHead" resourcekey="lbCategory" />
    <asp:DropDownList id="cboCategory" runat="server" AutoPostBack="True" /></td></tr>
  <tr><td>
    <asp:DataList id="lst" runat="server" EnableViewState="false" CssClass="Normal">
      <HeaderTemplate><asp:Label id="lbHeadID" runat="server" CssClass="SubHead" resourcekey="ID" /> <asp:Label id="lbHeadTitle" runat="server" CssClass="SubHead" resourcekey="Title" /></HeaderTemplate>
      <ItemTemplate><asp:CheckBox id="chkItem" runat="server" /> <asp:Label id="lbID" runat="server" Text='<%# Eval("ItemId") %>' /> <%# Eval("Title") %>
        <asp:CheckBox id="chkApproved" runat="server" Enabled="false" resourcekey="Approved" Checked='<%# Eval("IsApproved") %>' /> <%# Eval("PublishDate", "{0:d}") %></ItemTemplate>
    </asp:DataList></td></tr>
  <tr><td>
    <asp:LinkButton id="cmdSelectAll" runat="server" CssClass="CommandButton" resourcekey="cmdSelectAll" />
    <asp:LinkButton id="cmdUnSelectAll" runat="server" CssClass="CommandButton" resourcekey="cmdUnSelectAll" />
    <asp:LinkButton id="cmdApprove" runat="server" CssClass="CommandButton" resourcekey="cmdApprove" />
    <asp:LinkButton id="cmdUnApprove" runat="server" CssClass="CommandButton" resourcekey="cmdUnApprove" />
    <asp:LinkButton id="cmdDelete" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" />
    <asp:LinkButton id="cmdMoveto" runat="server" CssClass="CommandButton" resourcekey="cmdMoveto" />
    <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" /></td></tr>
</table>
<asp:Panel id="plMove" runat="server" Visible="false">
  <asp:DropDownList id="cboNewCategory" runat="server" />
  <asp:LinkButton id="cmdMove" runat="server" CssClass="CommandButton" resourcekey="cmdMove" />
  <asp:LinkButton id="cmdHideMove" runat="server" CssClass="CommandButton" resourcekey="cmdHideMove" />
</asp:Panel>
