<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlRelatedArticles" %>
<asp:Label id="lbSaveArticle" runat="server" CssClass="Normal" />
<table id="tbFiles" runat="server" class="DNNArticleRelatedEdit">
  <tr><td><asp:Label id="lbRealtedArticles" runat="server" CssClass="SubHead" />
    <asp:DataList id="lstRelatedArticles" runat="server">
      <ItemTemplate><%# Eval("Title") %> <asp:LinkButton id="cmdRemove" runat="server" CommandName="Remove" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="Remove" /></ItemTemplate>
    </asp:DataList></td></tr>
  <tr><td><asp:TextBox id="txtKey" runat="server" /> <asp:Button id="cmdSearch" runat="server" CausesValidation="false" /> <asp:Button id="cmdShowAll" runat="server" CausesValidation="false" />
    <asp:DataList id="lstAdd" runat="server">
      <ItemTemplate><%# Eval("Title") %> <asp:LinkButton id="cmdAddRelated" runat="server" CommandName="Add" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="Add" /></ItemTemplate>
    </asp:DataList></td></tr>
</table>
