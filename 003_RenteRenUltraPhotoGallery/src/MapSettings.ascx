<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MapSettings" %>
<table class="UMGSettings">
<tr><td>Width</td><td><asp:DropDownList id="cboWidth" runat="server"><asp:ListItem>300</asp:ListItem><asp:ListItem Selected="true">400</asp:ListItem><asp:ListItem>500</asp:ListItem><asp:ListItem>600</asp:ListItem><asp:ListItem>800</asp:ListItem></asp:DropDownList> px</td></tr>
<tr><td>Height</td><td><asp:DropDownList id="cboHeight" runat="server"><asp:ListItem>200</asp:ListItem><asp:ListItem Selected="true">300</asp:ListItem><asp:ListItem>400</asp:ListItem><asp:ListItem>500</asp:ListItem><asp:ListItem>600</asp:ListItem></asp:DropDownList> px</td></tr>
</table>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
