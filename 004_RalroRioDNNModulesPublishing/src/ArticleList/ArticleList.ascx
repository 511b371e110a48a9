<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListView" %>
<script type="text/javascript">function SetADTCookie(t) { document.cookie = 'ADT=' + encodeURIComponent(t) + '; path=/'; }</script>
<asp:PlaceHolder ID="phTemplate" runat="server" />
