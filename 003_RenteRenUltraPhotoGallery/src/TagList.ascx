<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagList" %>
<div class="UMGTagCloud"><asp:Repeater id="rptTags" runat="server"><ItemTemplate></ItemTemplate><SeparatorTemplate> </SeparatorTemplate></asp:Repeater></div>
