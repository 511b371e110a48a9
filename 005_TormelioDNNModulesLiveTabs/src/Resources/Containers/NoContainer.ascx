<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.UI.Containers.Container" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.Containers" Assembly="DotNetNuke" %>
<dnn:ActionsMenu id="dnnActions" runat="server" />
<div id="ContentPane" runat="server"></div>
