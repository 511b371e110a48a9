<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.CSSEditor" %>
<table>
  <tr><td><asp:Label id="lbTemplateList" runat="server" CssClass="SubHead" resourcekey="lbTemplateList" /></td>
    <td><asp:ListBox id="ListBox1" runat="server" Rows="8" AutoPostBack="True" /><br />
      <asp:LinkButton id="cmdEdit" runat="server" CssClass="CommandButton" resourcekey="cmdEdit" />
      <asp:LinkButton id="cmdAddNew" runat="server" CssClass="CommandButton" resourcekey="cmdAddNew" />
      <asp:LinkButton id="cmdClone" runat="server" CssClass="CommandButton" resourcekey="cmdClone" />
      <asp:LinkButton id="cmdDelete" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" /></td></tr>
</table>
<asp:Label id="lblHelpInfo" runat="server" CssClass="Normal" resourcekey="lblHelpInfo" />
<asp:Panel id="pnEdit" runat="server">
  <table id="tbEdit" runat="server">
    <tr><td><asp:Label id="lbFileName" runat="server" CssClass="SubHead" resourcekey="lbFileName" /></td>
      <td><asp:TextBox id="txtName" runat="server" Columns="50" /></td></tr>
    <tr><td><asp:Label id="lbTemplate" runat="server" CssClass="SubHead" resourcekey="lbTemplate" /></td>
      <td><asp:TextBox id="txtTemplate" runat="server" TextMode="MultiLine" Columns="80" Rows="20" /></td></tr>
  </table>
  <asp:LinkButton id="cmdUpdate" runat="server" CssClass="CommandButton" resourcekey="cmdUpdate" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="False" />
</asp:Panel>
