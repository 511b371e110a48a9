<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SafeDownload" %>
<!DOCTYPE html>
<html><head runat="server"><title>Download</title></head>
<body><form id="Form1" runat="server">
<table class="UMGDownloadInfo">
<tr><td class="SubHead"><asp:Label id="Label1" runat="server" Text="File" /></td><td class="Normal"><asp:Label id="lblDownloadName" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label2" runat="server" Text="Type" /></td><td class="Normal"><asp:Label id="lblContentType" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label3" runat="server" Text="Size" /></td><td class="Normal"><asp:Label id="lblFileSize" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label4" runat="server" Text="Downloads" /></td><td class="Normal"><asp:Label id="lblDownloadTimes" runat="server" /></td></tr>
</table>
<p><asp:HyperLink id="lnkDownload" runat="server" /></p>
<p class="Normal"><asp:Label id="Label5" runat="server" Text="The file opens or is saved as your browser is set to do." /> <asp:Label id="Label6" runat="server" Text="Use your browser's back button to return to the gallery." /></p>
</form></body></html>
