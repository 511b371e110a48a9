<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.XSFileDownloader" %>
<asp:Button id="btnDownload" runat="server" CssClass="CommandButton" />
