<%@ Control Language="C#" AutoEventWireup="true" Inherits="RalroRio.DNN.Modules.Publishing.ArticleDetailControls.ActionLinksPrint" %>
<a id="linkPrint" runat="server" target="_blank" class="pf_print"><img id="imgPrint" runat="server" alt="" /> <asp:Label ID="lbllinkPrint" runat="server" /></a>
