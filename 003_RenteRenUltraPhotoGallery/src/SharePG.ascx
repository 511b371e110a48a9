<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SharePG" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboPresentation" runat="server" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
<asp:Button id="btnUpdate" runat="server" Text="btnUpdate" />
<asp:Label id="lblShareLink" runat="server" />
