<%@ Page Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.UserPickerPage" %>
<%@ Register TagPrefix="xs" TagName="UserPicker" Src="XSUserPicker.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title><asp:PlaceHolder id="CSS" runat="server" /></head>
<body>
<form id="Form" runat="server">
<xs:UserPicker id="xsUserPicker" runat="server" />
<asp:HyperLink id="lnkClose" runat="server" CssClass="CommandButton" NavigateUrl="javascript:window.close();" />
</form>
</body>
</html>
