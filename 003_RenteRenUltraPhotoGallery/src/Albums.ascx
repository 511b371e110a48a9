<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Albums" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:Panel id="pnlParentAlbum" runat="server"><asp:DropDownList id="cboParentAlbum" runat="server" AutoPostBack="true" /></asp:Panel>
<asp:HyperLink id="lnkAddNew" runat="server" Text="Add album" />
<asp:DataList id="lstAlbumList" runat="server" CssClass="UMGAlbums">
<ItemTemplate>
<asp:Image id="imgLogo" runat="server" />
<a class="UMGAlbumTitle" href='<%# EditUrl("AlbumId", Eval("ItemId").ToString(), (bool)Eval("IsRss") ? "EditRssAlbum" : "EditStdAlbum") %>'><%# Eval("Title") %></a>
<asp:Label id="lblSub" runat="server" />
<span class="UMGOwner"><%# GetAlbumOwner((int)Eval("Owner")) %></span>
<a href='<%# EditUrl("AlbumId", Eval("ItemId").ToString(), "Manage") %>'>Manage</a>
<asp:ImageButton id="imgDelete" runat="server" ImageUrl="~/images/delete.gif" AlternateText="Delete" ToolTip='<%# Eval("ItemId") %>' OnClick="imgDelete_Click" />
<asp:Label id="lblSortOrder" runat="server" Visible="false" Text='<%# Eval("SortOrder") %>' />
<asp:Label id="lblAlbumId" runat="server" Visible="false" Text='<%# Eval("ItemId") %>' />
</ItemTemplate>
</asp:DataList>
<label>Move (from/to)</label> <asp:TextBox id="txtApplyDrag" runat="server" AutoPostBack="true" Columns="6" />
