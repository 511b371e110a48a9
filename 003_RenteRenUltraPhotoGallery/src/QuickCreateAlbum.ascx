<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.QuickCreateAlbum" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<upg:Header id="ctlHeader" runat="server" />
<asp:Button id="btnQuicklyCreate" runat="server" Text="Quickly create" />
