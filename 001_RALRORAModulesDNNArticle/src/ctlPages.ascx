<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlPages" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:Label id="lbSaveArticle" runat="server" CssClass="Normal" />
<table id="tablepages" runat="server" class="DNNArticlePagesEdit">
  <tr><td>
    <asp:LinkButton id="cmdAddPage" runat="server" CssClass="CommandButton" CausesValidation="false" />
    <asp:LinkButton id="cmdSavePage" runat="server" CssClass="CommandButton" ValidationGroup="Pages" />
    <asp:LinkButton id="cmdDeletePage" runat="server" CssClass="CommandButton" CausesValidation="false" />
    <asp:Menu id="mnPage" runat="server" Orientation="Horizontal" RenderingMode="Table" />
  </td></tr>
</table>
<table id="tbPage" runat="server">
  <tr><td><dnn:LabelControl id="lbPageTitle" runat="server" /></td><td><asp:TextBox id="txtPageTitle" runat="server" Columns="60" /></td></tr>
  <tr><td><dnn:LabelControl id="lbPageOrder" runat="server" /></td>
    <td><asp:TextBox id="txtPageOrder" runat="server" Columns="5" /><asp:CompareValidator id="CompareValidator2" runat="server" ControlToValidate="txtPageOrder" Display="Dynamic" ErrorMessage="*" Operator="DataTypeCheck" Type="Integer" ValidationGroup="Pages" /></td></tr>
  <tr><td colspan="2"><dnn:TextEditor id="txtPage" runat="server" Columns="80" Rows="12" /></td></tr>
</table>
<asp:Panel id="panelNoPage" runat="server"><asp:Label id="lbNoPage" runat="server" CssClass="Normal" /></asp:Panel>
