<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.UrlControl" %>
<asp:TextBox id="txtUrl" runat="server" Columns="50" /> <input type="file" id="fileUpload" runat="server" />
