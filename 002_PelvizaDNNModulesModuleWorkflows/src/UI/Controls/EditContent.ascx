<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.EditContent" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="mw" TagName="ModuleSelector" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/ModuleSelector.ascx" %>
<%@ Register TagPrefix="mw" TagName="LocalizationSelector" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/LocalizationSelector.ascx" %>
<%@ Register TagPrefix="mw" TagName="EditContentModeSelector" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/EditContentModeSelector.ascx" %>
<table id="tblSite" runat="server" class="Normal">
  <tr>
    <td><dnn:LabelControl id="plAction" runat="server" ControlName="cboActions" /></td>
    <td><asp:DropDownList id="cboActions" runat="server" AutoPostBack="true" /></td>
  </tr>
  <tr id="goToDraft" runat="server">
    <td><dnn:LabelControl id="LblGotoDraft" runat="server" ControlName="chkBoxGoToDraft" /></td>
    <td><asp:CheckBox id="chkBoxGoToDraft" runat="server" /></td>
  </tr>
  <tr>
    <td><dnn:LabelControl id="plSelectModule" runat="server" /></td>
    <td><mw:ModuleSelector id="ctlModuleSelector" runat="server" /></td>
  </tr>
  <tr id="trLocalization" runat="server">
    <td><dnn:LabelControl id="plLocalizationMode" runat="server" /></td>
    <td><mw:LocalizationSelector id="ctlLocalizationMode" runat="server" /></td>
  </tr>
  <tr id="trEdit" runat="server">
    <td><dnn:LabelControl id="plEditMode" runat="server" /></td>
    <td><mw:EditContentModeSelector id="ctlEditContentMode" runat="server" /></td>
  </tr>
</table>
<asp:LinkButton id="cmdProcess" runat="server" CssClass="CommandButton" Text="Process" />
<asp:LinkButton id="cmdReturn" runat="server" CssClass="CommandButton" Text="Return" CausesValidation="false" />
