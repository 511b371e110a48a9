<%-- Stand-in for DNN's default page: a page's modules, or one module control by its key, and the module settings page (code: stubs/DotNetNuke/HostPages.cs). --%>
<%@ Page Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Framework.DefaultPage" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form" runat="server" enctype="multipart/form-data">
<asp:ScriptManager id="ScriptManager" runat="server" EnablePartialRendering="false" />
<asp:Literal id="Menu" runat="server" />
<asp:PlaceHolder id="MessagePane" runat="server" />
<div id="ContentPane" runat="server" class="ContentPane"></div>
</form>
</body>
</html>
