<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.PageModerateList" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:TreeView id="tvTabs" runat="server" ShowLines="false" ExpandDepth="-1" />
<div>
  <asp:Label id="lblActions" runat="server" AssociatedControlID="cmdView" Text="Open the page chosen" />
  <asp:ImageButton id="cmdView" runat="server" ImageUrl="~/DesktopModules/Pelviza.ModuleWorkflows/images/view.svg" AlternateText="Open" />
  <dnn:HelpButtonControl id="hbtnViewHelp" runat="server" ResourceKey="cmdView" />
</div>
