<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.PageNav" %>
<div class="DNNArticlePageNav"><asp:PlaceHolder id="plPages" runat="server" /></div>
