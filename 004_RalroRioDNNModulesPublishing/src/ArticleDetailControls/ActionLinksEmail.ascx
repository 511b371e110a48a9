<%@ Control Language="C#" AutoEventWireup="true" Inherits="RalroRio.DNN.Modules.Publishing.ArticleDetailControls.ActionLinksEmail" %>
<span class="pf_email"><a href="javascript:showEmailPanel();"><img id="imgEmail" runat="server" alt="" /> <asp:Label ID="linkEmail" runat="server" /></a></span>
<div id="pnlEmail" runat="server" class="email_form hidden">
  <asp:Label ID="lblRequiredFields" runat="server" /><br />
  <asp:Label ID="lblFromAddress" runat="server" /> <input type="text" id="tbFromAddress" /><br />
  <asp:Label ID="lblToAddress" runat="server" /> <input type="text" id="tbToAddress" /><br />
  <asp:Label ID="lblMessage" runat="server" /> <textarea id="tbMessage" rows="3" cols="30"></textarea><br />
  <a href="javascript:sendemail();">Send</a> <a href="javascript:hideEmailPanel();">Cancel</a>
  <asp:Label ID="error_Email" runat="server" CssClass="NormalRed" />
</div>
