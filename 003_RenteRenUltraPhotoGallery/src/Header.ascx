<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Header" %>
<div class="UMGHeader"><asp:PlaceHolder id="plhLinks" runat="server" /></div>
