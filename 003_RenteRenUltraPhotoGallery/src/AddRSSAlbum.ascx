<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AddRSSAlbum" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:Label id="lblTitle" runat="server" />
<upg:ucRolePicker id="RolePicker3" runat="server" />
<asp:DropDownList id="lstParentAlbums" runat="server" />
<asp:CheckBox id="chkDefaultAlbum" runat="server" Text="Default album" />
<asp:TextBox id="txtUserName" runat="server" />
<asp:TextBox id="txtRssUrl" runat="server" />
<table><tr id="trParentAlbums" runat="server"><td></td></tr></table>
<table><tr id="trViewRoles" runat="server"><td></td></tr></table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
