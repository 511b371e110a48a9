<%@ Page Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.FileDownloaderPage" %>
<%@ Register TagPrefix="xs" TagName="FileDownloader" Src="XSFileDownloader.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title><asp:PlaceHolder id="CSS" runat="server" /></head>
<body>
<form id="Form" runat="server">
<asp:Label id="lblTitleDownload" runat="server" CssClass="Head" /><br />
<asp:Label id="lblDownload" runat="server" CssClass="Normal" /><br />
<xs:FileDownloader id="xsFileDownloader" runat="server" />
<asp:HyperLink id="lnkClose" runat="server" CssClass="CommandButton" />
</form>
</body>
</html>
