<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Popup" %>
<!DOCTYPE html>
<html><head runat="server"><title><%= HttpUtility.HtmlEncode(WindowTitle) %></title></head>
<body><form id="Form1" runat="server"><asp:Panel id="pnlContainer" runat="server" /></form></body></html>
