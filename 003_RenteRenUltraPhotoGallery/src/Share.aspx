<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Share" %>
<!DOCTYPE html>
<html><head runat="server"><title>Share</title></head>
<body><form id="Form1" runat="server">
<asp:HyperLink id="lnkLogo" runat="server" NavigateUrl="~/Default.aspx" /> <%= HttpUtility.HtmlEncode(PortalName) %>
<table id="tblForm" runat="server" class="UMGShare">
<tr><td class="SubHead"><asp:Label id="lblEmailToText" runat="server" resourcekey="EmailTo" /></td>
<td><asp:TextBox id="txtEmailTo" runat="server" TextMode="MultiLine" Rows="2" Columns="40" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtEmailTo" ErrorMessage="Please give an e-mail address." Display="Dynamic" CssClass="NormalRed" /><br />
<asp:Label id="lblEmailToHelp" runat="server" resourcekey="EmailToHelp" CssClass="Normal" /></td></tr>
<tr><td class="SubHead"><asp:Label id="lblYourNameText" runat="server" resourcekey="YourName" /></td>
<td><asp:TextBox id="txtYourName" runat="server" Columns="40" /><br /><asp:Label id="lblYourNameHelp" runat="server" resourcekey="YourNameHelp" CssClass="Normal" /></td></tr>
<tr><td class="SubHead"><asp:Label id="lblMessageText" runat="server" resourcekey="Message" /></td>
<td><asp:TextBox id="txtPersonalMessage" runat="server" TextMode="MultiLine" Rows="4" Columns="40" /><br /><asp:Label id="lblMessageHelp" runat="server" resourcekey="MessageHelp" CssClass="Normal" /></td></tr>
<tr><td></td><td><asp:Button id="cmdSend" runat="server" resourcekey="Send" Text="Send" /></td></tr>
</table>
<table id="tblResult" runat="server" visible="false" class="UMGShare">
<tr><td><asp:Image id="imgThumbnail" runat="server" /></td><td class="Normal"><asp:Label id="lblSendResult" runat="server" /></td></tr>
<tr><td colspan="2"><a href="javascript:window.close()"><%= Close %></a></td></tr>
</table>
</form></body></html>
