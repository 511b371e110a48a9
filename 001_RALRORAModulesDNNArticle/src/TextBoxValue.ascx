<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.TextBoxValue" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table>
  <tr>
  <td id="tdlb" runat="server">
    <dnn:LabelControl id="lbTitle" runat="server" />
    <asp:TextBox id="txtValue" runat="server" />
    <asp:RequiredFieldValidator id="rq" runat="server" ControlToValidate="txtValue" Display="Dynamic" ErrorMessage="*" />
  </td></tr>
</table>
