<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ucColorPicker" %>
<asp:TextBox id="txtColor" runat="server" CssClass="color" />
