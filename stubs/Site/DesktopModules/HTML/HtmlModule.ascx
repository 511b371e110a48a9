<%-- Stand-in for DNN's HTML module's view (code: stubs/DotNetNuke/Html.cs). --%>
<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.HTML.HtmlModule" %>
<div class="Normal"><asp:Literal id="lblContent" runat="server" /></div>
