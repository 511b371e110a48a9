<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.HTML.Settings" %>
<div><asp:CheckBox id="chkReplaceTokens" runat="server" Text="Replace tokens in the text" /></div>
