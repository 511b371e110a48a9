<%-- Stand-in for DNN's login page: signs a seeded user in (code: stubs/DotNetNuke/HostPages.cs). --%>
<%@ Page Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Framework.LoginPage" %>
<!DOCTYPE html>
<html>
<head><title>Login</title></head>
<body>
<form id="Form" runat="server">
<h2>Login</h2>
<label for="txtUsername">User Name</label> <asp:TextBox id="txtUsername" runat="server" /><br />
<label for="txtPassword">Password</label> <asp:TextBox id="txtPassword" runat="server" TextMode="Password" /><br />
<asp:Button id="cmdLogin" runat="server" Text="Login" OnClick="cmdLogin_Click" />
<asp:Label id="lblMessage" runat="server" CssClass="NormalRed" />
</form>
</body>
</html>
