<%@ Page Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.PopupSearch" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Search</title></head>
<body>
<form id="Form" runat="server">
  <asp:DropDownList id="cboPortals" runat="server" />
  <asp:DropDownList id="cboTabs" runat="server" />
</form>
</body>
</html>
