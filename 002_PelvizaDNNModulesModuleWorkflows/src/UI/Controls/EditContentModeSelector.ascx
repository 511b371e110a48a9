<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.EditContentModeSelector" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table id="tblEditContentModeSelector" runat="server">
  <tr>
    <td><dnn:LabelControl id="plEditMode" runat="server" ControlName="cboEditMode" /></td>
    <td><asp:DropDownList id="cboEditMode" runat="server" /></td>
  </tr>
</table>
