<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.myArticleComments" %>
<%@ Register TagPrefix="dnnarticle" TagName="CommentManagement" Src="CommentManagement.ascx" %>
<dnnarticle:CommentManagement id="myComment" runat="server" />
