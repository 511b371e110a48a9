<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagPicker" %>
<asp:TextBox id="txtTag" runat="server" />
