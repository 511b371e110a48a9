<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.HTMLValue" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table>
  <tr>
  <td id="tdlb" runat="server">
    <dnn:LabelControl id="lbTitle" runat="server" />
    <dnn:TextEditor id="txtContent" runat="server" />
    <asp:RequiredFieldValidator id="rq" runat="server" ControlToValidate="txtContent" Display="Dynamic" ErrorMessage="*" />
  </td></tr>
</table>
