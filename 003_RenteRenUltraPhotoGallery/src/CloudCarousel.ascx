<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.CloudCarousel" %>
<asp:Panel id="pnlHighslide" runat="server"></asp:Panel>
