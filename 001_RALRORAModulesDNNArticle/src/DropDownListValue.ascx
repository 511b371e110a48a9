<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.DropDownListValue" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table>
  <tr>
  <td id="tdlb" runat="server">
    <dnn:LabelControl id="lbTitle" runat="server" />
  </td><td id="Td1" runat="server">
    <asp:DropDownList id="cboSelector" runat="server" />
  </td></tr>
</table>
