<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListView" %>
<%@ Register TagPrefix="pf" TagName="ActionLinks" Src="Controls/ActionLinks.ascx" %>
<%@ Register TagPrefix="pf" TagName="Email" Src="../ArticleDetailControls/ActionLinksEmail.ascx" %>
<%@ Register TagPrefix="pf" TagName="Print" Src="../ArticleDetailControls/ActionLinksPrint.ascx" %>
<%@ Register TagPrefix="pf" TagName="Recommend" Src="../ArticleDetailControls/ActionLinksRecommend.ascx" %>
<%@ Register TagPrefix="pf" TagName="ShareThis" Src="../ArticleDetailControls/ActionLinksShareThis.ascx" %>
<script type="text/javascript">function SetADTCookie(t) { document.cookie = 'ADT=' + encodeURIComponent(t) + '; path=/'; }</script>
<asp:PlaceHolder ID="phTemplate" runat="server" />
<asp:HyperLink ID="lnkTags" runat="server" Text="Tags" Visible="false" />
<div class="pf_actions">
<pf:ActionLinks ID="ActionLinks" runat="server" ShowEmail="true" ShowPrint="true" ShowShareThis="true" ShowRecommendArticle="true" />
<pf:Email ID="Email" runat="server" /> <pf:Print ID="Print" runat="server" /> <pf:Recommend ID="Recommend" runat="server" /> <pf:ShareThis ID="ShareThis" runat="server" />
</div>
