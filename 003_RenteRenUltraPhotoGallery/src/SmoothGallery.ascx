<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SmoothGallery" %>
<asp:Panel id="pnlNotInstalled" runat="server"></asp:Panel>
<asp:Panel id="pnlSmoothGallery" runat="server"></asp:Panel>
