<%@ Page Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.FileUploaderPage" %>
<%@ Register TagPrefix="xs" TagName="FileUploader" Src="XSFileUploader.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title><asp:PlaceHolder id="CSS" runat="server" /></head>
<body>
<form id="Form" runat="server" enctype="multipart/form-data">
<xs:FileUploader id="xsFileUploader" runat="server" />
</form>
</body>
</html>
