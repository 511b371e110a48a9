<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.PurchasedItemsSettings" %>
<table class="UMGSettings">
<tr><td>Items a page</td><td><asp:DropDownList id="cboPageSize" runat="server"><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="0">All</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Invoice prefix</td><td><asp:TextBox id="txtInvoicePrefix" runat="server" /></td></tr>
</table>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
