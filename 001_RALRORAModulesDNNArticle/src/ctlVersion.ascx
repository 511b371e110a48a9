<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlVersion" %>
<table id="Table1" runat="server" class="DNNArticleVersions">
  <tr><td>
    <asp:DataList id="lstVersions" runat="server">
      <ItemTemplate>
        <%# Eval("VersionNumber") %> <%# Eval("CreatedDate") %>
        <asp:LinkButton id="cView" runat="server" CommandName="view" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" resourcekey="cView" />
        <asp:LinkButton id="cRollBack" runat="server" CommandName="rollback" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" resourcekey="cRollBack" />
        <asp:LinkButton id="cDelete" runat="server" CommandName="delete" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" resourcekey="cDelete" />
      </ItemTemplate>
    </asp:DataList>
  </td></tr>
</table>
<table id="tbPreview" runat="server" visible="false" class="DNNArticleVersionPreview">
  <tr><td><asp:Label id="lblVersion" runat="server" CssClass="SubHead" /></td><td><asp:Label id="lbVersion" runat="server" /></td></tr>
  <tr><td><asp:Label id="lblTitle" runat="server" CssClass="SubHead" /></td><td><asp:Label id="lbTitle" runat="server" /></td></tr>
  <tr><td><asp:Label id="lblSummary" runat="server" CssClass="SubHead" /></td><td><asp:Label id="lbDescription" runat="server" /></td></tr>
  <tr><td><asp:Label id="lblContent" runat="server" CssClass="SubHead" /></td><td><asp:Label id="lbContent" runat="server" /></td></tr>
  <tr><td><asp:Label id="lblPages" runat="server" CssClass="SubHead" /></td>
    <td><asp:DataList id="lstPages" runat="server"><ItemTemplate><asp:Label id="lblPageTitle" runat="server" /> <%# Eval("Title") %><br /><asp:Label id="lblPageContent" runat="server" /> <%# Eval("Content") %></ItemTemplate></asp:DataList></td></tr>
</table>
