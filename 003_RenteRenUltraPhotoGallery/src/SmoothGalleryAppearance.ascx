<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SmoothGalleryAppearance" %>
<asp:DropDownList id="rdoTransition" runat="server"><asp:ListItem Value="fade">Fade</asp:ListItem><asp:ListItem Value="crossfade">Cross fade</asp:ListItem><asp:ListItem Value="fadebg">Fade background</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="rdoWhenClickOnPhoto" runat="server"><asp:ListItem Value="lightbox">Lightbox</asp:ListItem><asp:ListItem Value="link">Link</asp:ListItem><asp:ListItem Value="none">None</asp:ListItem></asp:DropDownList>
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
