<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SmoothGalleryAppearance" %>
<table>
<tr><td>Transition</td><td><asp:DropDownList id="rdoTransition" runat="server"><asp:ListItem Value="fade">Fade</asp:ListItem><asp:ListItem Value="crossfade">Cross fade</asp:ListItem><asp:ListItem Value="fadebg">Fade background</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>When a photo is clicked</td><td><asp:DropDownList id="rdoWhenClickOnPhoto" runat="server"><asp:ListItem Value="lightbox">Lightbox</asp:ListItem><asp:ListItem Value="link">Link</asp:ListItem><asp:ListItem Value="none">None</asp:ListItem></asp:DropDownList></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
