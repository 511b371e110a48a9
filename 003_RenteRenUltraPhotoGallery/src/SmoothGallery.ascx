<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SmoothGallery" %>
<asp:Panel id="pnlNotInstalled" runat="server" Visible="false">SmoothGallery (Scripts/smoothgallery/jd.gallery.js) is not installed.</asp:Panel>
<asp:Panel id="pnlSmoothGallery" runat="server"><script type="text/javascript" src="<%= ResolveUrl("Scripts/smoothgallery/jd.gallery.js") %>"></script>
<%= DataHtml %>
<script type="text/javascript">new gallerySet(document.getElementById('myGallerySet'), { timed: true<%= Transition %> });</script></asp:Panel>
