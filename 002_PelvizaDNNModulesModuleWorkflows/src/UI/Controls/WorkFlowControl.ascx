<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.WorkFlowControl" %>
<%@ Register TagPrefix="mw" TagName="Moderation" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/Moderation.ascx" %>
<div class="mwWorkflow">
  <asp:Label id="lblStatus" runat="server" CssClass="mwStatus" />
  <asp:HyperLink id="lnkOtherVersion" runat="server" />
  <mw:Moderation id="ctlModeration" runat="server" />
</div>
