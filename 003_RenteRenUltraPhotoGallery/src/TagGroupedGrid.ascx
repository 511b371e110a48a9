<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagGroupedGrid" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<div class="UMGTagGroupedGrid" style="width:<%= GalleryWidthEx %>px">
<div class="tggSearch"><asp:TextBox id="txtSearch" runat="server" /> <asp:ImageButton id="imgSearch" runat="server" ImageUrl="~/images/save.gif" AlternateText="Search" /></div>
<asp:DataList id="lstTags" runat="server" RepeatDirection="Horizontal" CssClass="tggTags"><ItemTemplate><asp:LinkButton id="lnkTag" runat="server" Text='<%# Container.DataItem %>' OnClick="lnkTag_Click" /></ItemTemplate></asp:DataList>
<asp:DataList id="lstMedias" runat="server" CssClass="tggGroups" OnItemDataBound="lstMedias_ItemDataBound"><ItemTemplate>
<h3><%# HttpUtility.HtmlEncode(((System.Collections.Generic.KeyValuePair<string, System.Collections.ArrayList>)Container.DataItem).Key) %></h3>
<asp:DataList id="lstPhotos" runat="server" RepeatDirection="Horizontal"><ItemTemplate><%# GetPhotoDisplay((RenteRen.UltraPhotoGallery.PhotoInfo)Container.DataItem) %></ItemTemplate></asp:DataList>
<asp:LinkButton id="lnkSeeMore" runat="server" Text="See more" ToolTip='<%# ((System.Collections.Generic.KeyValuePair<string, System.Collections.ArrayList>)Container.DataItem).Key %>' OnClick="lnkSeeMore_Click" />
</ItemTemplate></asp:DataList>
<asp:Panel id="pnlLargeList" runat="server" Visible="false">
<asp:LinkButton id="lnkReturn" runat="server" Text="Back" OnClick="lnkReturn_Click" /> <asp:Label id="lblSelection" runat="server" />
<asp:DataList id="lstLargeList" runat="server" RepeatDirection="Horizontal" RepeatColumns="4"><ItemTemplate><%# GetPhotoDisplay2((RenteRen.UltraPhotoGallery.PhotoInfo)Container.DataItem) %></ItemTemplate></asp:DataList>
<upg:NumericPagination id="ucNumericPagination" runat="server" />
<asp:Label id="lblNoResults" runat="server" Visible="false" />
</asp:Panel>
</div>
