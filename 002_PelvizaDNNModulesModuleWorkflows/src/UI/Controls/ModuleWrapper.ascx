<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ModuleWrapper" %>
<%@ Register TagPrefix="mw" TagName="WorkFlowControl" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/WorkFlowControl.ascx" %>
<%@ Register TagPrefix="mw" TagName="WrapperFooter" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/WrapperFooter.ascx" %>
<mw:WorkFlowControl id="ctlWorkFlowControl" runat="server" />
<div id="WrapperControlWrapper" runat="server"></div>
<div id="WrapperFooterWrapper" runat="server"><mw:WrapperFooter id="ctlWrapperFooter" runat="server" /></div>
