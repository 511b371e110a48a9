<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MediaLibrary" %>
<asp:TextBox id="txtMediaPath" runat="server" />
<asp:Label id="lblData" runat="server" />
