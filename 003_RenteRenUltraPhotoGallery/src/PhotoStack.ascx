<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.PhotoStack" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<asp:Panel id="pnlPageSize" runat="server" Visible="false">
<table><tr id="trHeader" runat="server"><td><asp:DropDownList id="cboParentAlbum" runat="server" /><asp:DropDownList id="cboPageSize" runat="server" /></td></tr></table>
<asp:DataList id="lstPhotoList" runat="server"><ItemTemplate></ItemTemplate></asp:DataList>
<upg:NumericPagination id="ucNumericPagination" runat="server" />
</asp:Panel>
<div id="UMGPhotoStack<%= ModuleId %>" class="ps_container" style="position:relative;width:<%= GalleryWidthEx %>px;min-height:<%= GalleryHeightEx %>px"><%= DataHtml %></div>
<script type="text/javascript">jQuery(function ($) { $('#UMGPhotoStack<%= ModuleId %> .ps_album').click(function () { var images = $(this).find('.ps_images img'); images.each(function () { if (!this.getAttribute('src')) this.setAttribute('src', this.getAttribute('alt')); }); $(this).find('.ps_images').toggle(); }); });</script>
