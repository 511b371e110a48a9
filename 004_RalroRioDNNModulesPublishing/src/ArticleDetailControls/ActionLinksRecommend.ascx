<%@ Control Language="C#" AutoEventWireup="true" Inherits="RalroRio.DNN.Modules.Publishing.ArticleDetailControls.ActionLinksRecommend" %>
<a id="linkRecommend" runat="server" class="pf_recommend"><img id="imgRecommend" runat="server" alt="" /> <asp:Label ID="lblRecommend" runat="server" /></a>
<asp:Panel ID="recReceived" runat="server" style="display:none"><img id="imgRecReceived" runat="server" alt="" /> <asp:Label ID="lblRecReceived" runat="server" /></asp:Panel>
