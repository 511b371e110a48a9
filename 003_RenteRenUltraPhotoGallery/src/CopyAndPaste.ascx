<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.CopyAndPaste" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:RadioButtonList id="optInfo" runat="server" />
