<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ViewDNNArticle" %>
<asp:Literal id="ltscript" runat="server" />
<asp:PlaceHolder id="plContent" runat="server" />
