<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TiltViewer" %>
<asp:Panel id="pnlNotInstalled" runat="server"></asp:Panel>
<asp:Panel id="pnlTiltViewer" runat="server"></asp:Panel>
