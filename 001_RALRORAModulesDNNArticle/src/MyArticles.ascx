<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.MyArticles" %>
<%@ Register TagPrefix="dnnarticle" TagName="ctlArticleListBase" Src="ctlArticleListBase.ascx" %>
<dnnarticle:ctlArticleListBase id="MyArticleList" runat="server" />
<asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" />
