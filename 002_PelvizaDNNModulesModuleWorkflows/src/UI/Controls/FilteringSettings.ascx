<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.FilteringSettings" %>
<%@ Register TagPrefix="dnnwc" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<dnnwc:PropertyEditorControl id="peFiltering" runat="server" />
<dnnwc:CommandButton id="cmdSave" runat="server" ResourceKey="cmdSave" CssClass="CommandButton" />
<dnnwc:CommandButton id="cmdReset" runat="server" ResourceKey="cmdReset" CssClass="CommandButton" CausesValidation="false" />
