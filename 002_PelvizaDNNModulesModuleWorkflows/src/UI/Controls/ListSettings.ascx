<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ListSettings" %>
<%@ Register TagPrefix="dnnwc" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<dnnwc:PropertyEditorControl id="peListSettings" runat="server" />
<asp:LinkButton id="cmdUpdateList" runat="server" CssClass="CommandButton" Text="Update" />
<asp:LinkButton id="cmdCancelList" runat="server" CssClass="CommandButton" Text="Cancel" CausesValidation="false" />
