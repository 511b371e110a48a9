<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.UI.Containers.Container" %>
<div id="ContentPane" runat="server"></div>
