<%@ Page Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.PopupTree" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Categories</title></head>
<body><form id="Form" runat="server"></form></body>
</html>
