<%-- Stand-in for DNN's HTML module's settings (code: stubs/DotNetNuke/Html.cs). --%>
<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.HTML.Settings" %>
<div><asp:CheckBox id="chkReplaceTokens" runat="server" Text="Replace tokens in the text" /></div>
