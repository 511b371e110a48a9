<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlRating" %>
<div class="DNNArticleRating">
<asp:LinkButton id="cmdRating" runat="server" CausesValidation="false" />
<asp:Panel id="plRating" runat="server" Visible="false">
  <asp:RadioButtonList id="Ratings" runat="server" RepeatDirection="Horizontal">
    <asp:ListItem Value="1">1</asp:ListItem>
    <asp:ListItem Value="2">2</asp:ListItem>
    <asp:ListItem Value="3">3</asp:ListItem>
    <asp:ListItem Value="4">4</asp:ListItem>
    <asp:ListItem Value="5">5</asp:ListItem>
  </asp:RadioButtonList>
  <asp:LinkButton id="cmdSubmit" runat="server" CssClass="CommandButton" CausesValidation="false" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" CausesValidation="false" />
</asp:Panel>
</div>
