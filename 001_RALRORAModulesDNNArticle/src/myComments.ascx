<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.myComments" %>
<%@ Register TagPrefix="dnnarticle" TagName="CommentManagement" Src="CommentManagement.ascx" %>
<dnnarticle:CommentManagement id="myComment" runat="server" />
