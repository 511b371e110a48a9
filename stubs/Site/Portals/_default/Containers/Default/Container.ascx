<%-- Stand-in for DNN's default container: a module's title, action menu and content. --%>
<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.UI.Containers.Container" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.Containers" Assembly="DotNetNuke" %>
<div class="dnnContainer">
<dnn:ActionsMenu id="dnnActions" runat="server" />
<dnn:Title id="dnnTitle" runat="server" />
<div id="ContentPane" runat="server"></div>
</div>
