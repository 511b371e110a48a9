<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.HtmlImageStack" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<asp:DropDownList id="cboParentAlbum" runat="server" />
<upg:NumericPagination id="ucNumericPagination" runat="server" />
<!-- TODO DataList lstPhotoList -->
<asp:DropDownList id="cboPageSize" runat="server" />
<asp:Panel id="pnlPageSize" runat="server"></asp:Panel>
<table><tr id="trHeader" runat="server"><td></td></tr></table>
