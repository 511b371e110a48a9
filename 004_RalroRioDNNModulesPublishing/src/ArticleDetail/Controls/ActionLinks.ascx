<%@ Control Language="C#" AutoEventWireup="true" Inherits="RalroRio.DNN.Modules.Publishing._ActionLinks" %>
<asp:Panel ID="updateEmailWrapper" runat="server">
<asp:PlaceHolder ID="phEmail" runat="server">
  <a href="#" class="linkEmail" onclick="var p = this.nextSibling; p.className = p.className == 'email_form' ? 'email_form hidden' : 'email_form'; return false;">E-mail this article</a><div id="pnlEmail" runat="server" class="email_form hidden">
    <asp:Label runat="server" AssociatedControlID="tbFromAddress" Text="Your e-mail" /> <asp:TextBox ID="tbFromAddress" runat="server" /><br />
    <asp:Label runat="server" AssociatedControlID="tbToAddress" Text="Friend's e-mail" /> <asp:TextBox ID="tbToAddress" runat="server" /><br />
    <asp:Label runat="server" AssociatedControlID="tbMessage" Text="Message" /> <asp:TextBox ID="tbMessage" runat="server" TextMode="MultiLine" /><br />
    <asp:Button ID="btnSendEmail" runat="server" Text="Send" OnClick="btnSendEmail_Click" />
    <asp:PlaceHolder ID="phErrorMessage" runat="server" Visible="false"><span class="NormalRed">The e-mail could not be sent: please enter valid e-mail addresses.</span></asp:PlaceHolder>
  </div>
  <asp:Panel ID="pnlMessageContainer" runat="server" Visible="false" CssClass="email_sent">Your e-mail has been sent.</asp:Panel>
</asp:PlaceHolder>
</asp:Panel>
<asp:PlaceHolder ID="phPrint" runat="server" />
<asp:Panel ID="pnlShareThis" runat="server"><asp:Literal ID="ltlShareThisScript" runat="server" /></asp:Panel>
<asp:Panel ID="pnlRecommend" runat="server"><a id="linkRecommend" runat="server">Recommend this article</a></asp:Panel>
