<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SideNav" %>
<div id="UMGContainer<%= ModuleId %>" style="width:<%= GalleryWidthEx %>px;height:<%= GalleryHeightEx %>px"><a href="<%= GetHtmlVersion() %>">HTML version</a></div>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/swfobject.js") %>"></script>
<script type="text/javascript">swfobject.embedSWF("<%= ResolveUrl("SideNav.swf") %>", "UMGContainer<%= ModuleId %>", "<%= GalleryWidthEx %>", "<%= GalleryHeightEx %>", "9.0.0", false, {}, { flashvars: "<%= FlashVars %>", wmode: "transparent", allowFullScreen: "<%= SupportFullScreen.ToString().ToLower() %>" });</script>
