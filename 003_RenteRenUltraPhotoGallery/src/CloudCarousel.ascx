<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.CloudCarousel" %>
<div id="UMGCloud<%= ModuleId %>" class="UMGCloudCarousel" style="position:relative;width:<%= GalleryWidthEx %>px;height:<%= GalleryHeightEx %>px;background:url('<%= Background %>') no-repeat center"><%= DataHtml %></div>
<asp:Panel id="pnlHighslide" runat="server" Visible="false"></asp:Panel>
<script type="text/javascript">jQuery(function ($) { $('#UMGCloud<%= ModuleId %>').CloudCarousel({ <%= Params %> }); });</script>
