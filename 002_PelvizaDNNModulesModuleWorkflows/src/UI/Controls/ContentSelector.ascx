<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ContentSelector" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="mwc" Namespace="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls" Assembly="Pelviza.DNN.Modules.ModuleWorkflows" %>
<%@ Register TagPrefix="mw" TagName="ModuleSelector" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/ModuleSelector.ascx" %>
<table id="tblContentSelector" runat="server">
  <tr>
    <td><dnn:LabelControl id="plModule" runat="server" /></td>
    <td><mw:ModuleSelector id="ctlModuleSelector" runat="server" /></td>
  </tr>
  <tr id="trSingleSelect" runat="server">
    <td><dnn:LabelControl id="plSingleSelect" runat="server" ControlName="cboContents" /></td>
    <td><asp:DropDownList id="cboContents" runat="server" DataTextField="Title" DataValueField="AccessKey" /></td>
  </tr>
  <tr id="trMultiSelect" runat="server">
    <td><dnn:LabelControl id="plMultiSelect" runat="server" /></td>
    <td><mwc:DualListControl id="ctlSelectedContents" runat="server" /></td>
  </tr>
</table>
