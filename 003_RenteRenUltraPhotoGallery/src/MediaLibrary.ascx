<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MediaLibrary" %>
<div class="UMGMediaLibrary">
<div class="LibMenu"><%= LeftMenu %></div>
<asp:TextBox id="txtMediaPath" runat="server" />
<asp:Label id="lblData" runat="server" />
</div>
<script type="text/javascript">hs.outlineType = '<%= Theme %>'; hs.wrapperClassName = '<%= WrapperClass %>';</script>
