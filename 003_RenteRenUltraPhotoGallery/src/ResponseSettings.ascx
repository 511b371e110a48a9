<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ResponseSettings" %>
<table class="UMGSettings">
<tr><td>Who may comment</td><td><asp:DropDownList id="cboAllowComments" runat="server"><asp:ListItem Value="All">All</asp:ListItem><asp:ListItem Value="Registered">Registered</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Comments a page</td><td><asp:DropDownList id="cboPageSize" runat="server"><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="0">All</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Also notify (e-mail)</td><td><asp:TextBox id="txtNotification" runat="server" /></td></tr>
</table>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
