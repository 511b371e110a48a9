<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.EditContentMetaDatas" %>
<%@ Register TagPrefix="dnnwc" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<h3><asp:Label id="lblTitle" runat="server" /></h3>
<dnnwc:PropertyEditorControl id="peMetaDatas" runat="server" LocalResourceFile="~/DesktopModules/Pelviza.ModuleWorkflows/App_LocalResources/SharedResources.resx" />
<dnnwc:CommandButton id="cmdSave" runat="server" ResourceKey="cmdSave" CssClass="CommandButton" />
<dnnwc:CommandButton id="cmdCancel" runat="server" ResourceKey="cmdCancel" CssClass="CommandButton" CausesValidation="false" />
