<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.CategoriesList" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:Panel id="pnlTabs" runat="server">
<table class="DNNArticleCategories">
  <tr><td rowspan="2"><asp:ListBox id="lstCategories" runat="server" Rows="15" DataTextField="Title" DataValueField="ItemID" CssClass="NormalTextBox" Width="300" /></td>
    <td><asp:Label id="lblMovePage" runat="server" CssClass="SubHead" resourcekey="MovePage" /><br />
      <asp:ImageButton id="cmdUp" runat="server" CommandName="up" ImageUrl="~/images/up.gif" AlternateText="Up" resourcekey="cmdUp" /><dnn:HelpButtonControl id="hbtnUpHelp" runat="server" ResourceKey="cmdUp" /><br />
      <asp:ImageButton id="cmdDown" runat="server" CommandName="down" ImageUrl="~/images/dn.gif" AlternateText="Down" resourcekey="cmdDown" /><dnn:HelpButtonControl id="hbtnDownHelp" runat="server" ResourceKey="cmdDown" /><br />
      <asp:ImageButton id="cmdLeft" runat="server" CommandName="left" ImageUrl="~/images/lt.gif" AlternateText="Left" resourcekey="cmdLeft" /><dnn:HelpButtonControl id="hbtnLeftHelp" runat="server" ResourceKey="cmdLeft" /><br />
      <asp:ImageButton id="cmdRight" runat="server" CommandName="right" ImageUrl="~/images/rt.gif" AlternateText="Right" resourcekey="cmdRight" /><dnn:HelpButtonControl id="hbtnRightHelp" runat="server" ResourceKey="cmdRight" /></td></tr>
  <tr><td><asp:Label id="lblActions" runat="server" CssClass="SubHead" resourcekey="Actions" /><br />
      <asp:ImageButton id="cmdEdit" runat="server" ImageUrl="~/images/edit.gif" AlternateText="Edit" resourcekey="cmdEdit" /><dnn:HelpButtonControl id="hbtnViewHelp" runat="server" ResourceKey="cmdEdit" /></td></tr>
</table>
</asp:Panel>
<asp:LinkButton id="cmdAdd" runat="server" CssClass="CommandButton" resourcekey="cmdAdd" />
<asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="false" />
