<%@ Control Language="C#" AutoEventWireup="true" Inherits="RalroRio.DNN.Modules.Publishing.ArticleDetailControls.ActionLinksShareThis" %>
<asp:Literal ID="ltlShareThisScript" runat="server" />
