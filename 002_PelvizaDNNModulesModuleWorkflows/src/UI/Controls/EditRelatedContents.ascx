<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.EditRelatedContents" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="mw" TagName="ContentSelector" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/ContentSelector.ascx" %>
<table id="tblSite" runat="server" class="Normal">
  <tr>
    <td><dnn:LabelControl id="plContents" runat="server" /></td>
    <td><mw:ContentSelector id="ctlContents" runat="server" /></td>
  </tr>
</table>
<asp:LinkButton id="cmdSave" runat="server" CssClass="CommandButton" Text="Save" />
<asp:LinkButton id="cmdReturn" runat="server" CssClass="CommandButton" Text="Return" CausesValidation="false" />
