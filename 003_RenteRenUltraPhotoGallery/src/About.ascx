<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.About" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:Label id="lblCopyright" runat="server" />
<asp:HyperLink id="lnkActivate" runat="server" Text="Activate" />
