<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagGroupedGrid" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<!-- TODO DataList lstTags -->
<!-- TODO DataList lstMedias -->
<asp:TextBox id="txtSearch" runat="server" />
<asp:Panel id="pnlLargeList" runat="server"></asp:Panel>
<asp:Label id="lblSelection" runat="server" />
<!-- TODO DataList lstLargeList -->
<upg:NumericPagination id="ucNumericPagination" runat="server" />
<asp:Label id="lblNoResults" runat="server" />
<asp:ImageButton id="imgSearch" runat="server" />
