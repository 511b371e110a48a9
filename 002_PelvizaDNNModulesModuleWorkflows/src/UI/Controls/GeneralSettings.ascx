<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.GeneralSettings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="dnnwc" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="mw" TagName="ModuleSelector" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/ModuleSelector.ascx" %>
<table class="Normal">
  <tr><td><dnn:LabelControl id="plNotificationType" runat="server" ControlName="rblNotificationType" /></td>
    <td><asp:RadioButtonList id="rblNotificationType" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
  <tr><td><dnn:LabelControl id="plEmail" runat="server" ControlName="txtEmail" /></td>
    <td><asp:TextBox id="txtEmail" runat="server" Columns="60" /></td></tr>
  <tr><td><dnn:LabelControl id="plCategoryModule" runat="server" /></td>
    <td><mw:ModuleSelector id="ctlCategoryModule" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lblModeration" runat="server" /></td>
    <td><asp:CheckBox id="chkCanApproveMyChanges" runat="server" Text="Approvers may approve their own changes" /><br />
      <asp:CheckBox id="chkAllEditorCanModifiy" runat="server" Text="All editors may change a draft" /><br />
      <asp:CheckBox id="chkApplyWorkflowPermission" runat="server" Text="Wrapping gives the workflow permissions" /></td></tr>
  <tr><td><dnn:LabelControl id="lblLocalization" runat="server" ControlName="chkAllowFallBack" /></td>
    <td><asp:CheckBox id="chkAllowFallBack" runat="server" Text="Shown in the other languages when not translated" /></td></tr>
</table>
<dnnwc:CommandButton id="cmdUpdate" runat="server" ResourceKey="cmdUpdate" CssClass="CommandButton" />
<dnnwc:CommandButton id="cmdCancel" runat="server" ResourceKey="cmdCancel" CssClass="CommandButton" CausesValidation="false" />
