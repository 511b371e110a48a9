<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SmoothGalleryAppearance" %>
<asp:DropDownList id="rdoTransition" runat="server" />
<asp:DropDownList id="rdoWhenClickOnPhoto" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
