<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AmazonS3" %>
<div class="UMGWizard">
<asp:Label id="lblTitle" runat="server" CssClass="Head" Text="Amazon S3" /> step <%= Title %> of 4
<asp:Panel id="pnlAccessKey" runat="server">
<p>Your Amazon Web Services keys; they are checked by listing your buckets.</p>
<table><tr><td>Access key ID</td><td><asp:TextBox id="txtAccessKeyId" runat="server" Columns="40" /></td></tr>
<tr><td>Secret access key</td><td><asp:TextBox id="txtSecretAccessKey" runat="server" Columns="40" /></td></tr></table>
</asp:Panel>
<asp:Panel id="pnlBucket" runat="server" Visible="false">
<p>The bucket the gallery's files move to.</p>
<asp:DropDownList id="cboBuckets" runat="server" /> <asp:Button id="btnRemove" runat="server" Text="Remove bucket" /><br />
New bucket <asp:TextBox id="txtBucket" runat="server" /> <asp:Button id="btnAdd" runat="server" Text="Add bucket" />
</asp:Panel>
<asp:Panel id="pnlBatchQuantity" runat="server" Visible="false">
<p>How many albums and items each scheduled run moves.</p>
<asp:TextBox id="txtBatchQuantity" runat="server" Columns="5" /> items a run<br />
<asp:CheckBox id="chkShortUrl" runat="server" Text="Short addresses (without the portal's folder)" />
</asp:Panel>
<asp:Panel id="pnlOperationTime" runat="server" Visible="false">
<p><asp:Label id="lblScheduler" runat="server" /></p>
</asp:Panel>
<asp:Label id="lblMessage" runat="server" CssClass="NormalRed" /><br />
<asp:Button id="btnNextStep" runat="server" Text="Next" /> <asp:Button id="btnFinish" runat="server" Text="Finish" Visible="false" />
</div>
