<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Albums" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:HyperLink id="lnkAddNew" runat="server" />
<!-- TODO DataList lstAlbumList -->
<asp:Panel id="pnlParentAlbum" runat="server"></asp:Panel>
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:TextBox id="txtApplyDrag" runat="server" />
<asp:RadioButtonList id="optInfo" runat="server" />
