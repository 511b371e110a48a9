<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.PageWorkFlow" %>
<%@ Register TagPrefix="mw" TagName="Moderation" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/Moderation.ascx" %>
<div id="pnlPageWorkflow" runat="server" class="mwPageWorkflow">
  <asp:Label id="lblStatus" runat="server" CssClass="mwStatus" />
  <asp:HyperLink id="lnkOtherVersion" runat="server" />
  <mw:Moderation id="ctlModeration" runat="server" />
</div>
