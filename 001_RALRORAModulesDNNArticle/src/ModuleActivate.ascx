<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ModuleActivate" %>
<div>
  <asp:Button id="btnAutoPage" runat="server" CssClass="CommandButton" resourcekey="btnAutoPage" />
  <asp:Button id="btnManualpage" runat="server" CssClass="CommandButton" resourcekey="btnManualpage" />
</div>
<asp:Panel id="panelAutoActivate" runat="server">
  <asp:Label id="lblInvoiceNumber" runat="server" CssClass="SubHead" resourcekey="lblInvoiceNumber" />
  <asp:TextBox id="txtInvoiceNumber" runat="server" Columns="40" />
  <asp:Button id="btnAutoActivate" runat="server" CssClass="CommandButton" resourcekey="btnAutoActivate" />
</asp:Panel>
<asp:Panel id="panelManualActivate" runat="server" Visible="False">
  <asp:Label id="lblActivateURL" runat="server" CssClass="SubHead" resourcekey="lblActivateURL" />
  <asp:Label id="lblURL" runat="server" CssClass="Normal" /><br />
  <asp:Label id="lblActivateCode" runat="server" CssClass="SubHead" resourcekey="lblActivateCode" />
  <asp:TextBox id="txtActivateCode" runat="server" Columns="40" /><br />
  <asp:Label id="lblLicenseCode" runat="server" CssClass="SubHead" resourcekey="lblLicenseCode" />
  <asp:TextBox id="txtLicenseCode" runat="server" Columns="40" ReadOnly="True" />
  <asp:Button id="btnMadeLicense" runat="server" CssClass="CommandButton" resourcekey="btnMadeLicense" />
</asp:Panel>
<asp:Button id="btnCancel" runat="server" CssClass="CommandButton" resourcekey="btnCancel" />
