<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TiltViewer" %>
<asp:Panel id="pnlNotInstalled" runat="server" Visible="false">TiltViewer.swf is not installed.</asp:Panel>
<asp:Panel id="pnlTiltViewer" runat="server"><div id="UMGContainer<%= ModuleId %>" style="width:<%= GalleryWidthEx %>px;height:<%= GalleryHeightEx %>px"><a href="<%= GetHtmlVersion() %>">HTML version</a></div>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/swfobject.js") %>"></script>
<script type="text/javascript">swfobject.embedSWF("<%= ResolveUrl("TiltViewer.swf") %>", "UMGContainer<%= ModuleId %>", "<%= GalleryWidthEx %>", "<%= GalleryHeightEx %>", "9.0.0", false, {}, { flashvars: "<%= MyFlashVars %>", wmode: "transparent" });</script></asp:Panel>
