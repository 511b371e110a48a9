<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.FreeContentList" %>
<asp:Repeater id="rptFreeContent" runat="server"><HeaderTemplate></HeaderTemplate><ItemTemplate></ItemTemplate><SeparatorTemplate></SeparatorTemplate><FooterTemplate></FooterTemplate></asp:Repeater>
