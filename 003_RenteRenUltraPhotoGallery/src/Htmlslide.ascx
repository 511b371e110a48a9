<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Htmlslide" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<asp:Panel id="pnlPageSize" runat="server" Visible="false">
<table><tr id="trHeader" runat="server"><td><asp:DropDownList id="cboParentAlbum" runat="server" /><asp:DropDownList id="cboPageSize" runat="server" /></td></tr></table>
<asp:DataList id="lstPhotoList" runat="server"><ItemTemplate></ItemTemplate></asp:DataList>
<upg:NumericPagination id="ucNumericPagination" runat="server" />
</asp:Panel>
<div id="UMGSlide<%= ModuleId %>" class="umgslide"><%= DataHtml %></div>
<script type="text/javascript">
<%= Transition_Scripts %>
<%= Template_Script %>
</script>
