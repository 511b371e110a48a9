<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AddRSSAlbum" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<h3><asp:Label id="lblTitle" runat="server" /></h3>
<table class="UMGForm">
<tr><td>Feed address</td><td><asp:TextBox id="txtRssUrl" runat="server" Columns="60" /></td></tr>
<tr id="trParentAlbums" runat="server"><td>Parent album</td><td><asp:DropDownList id="lstParentAlbums" runat="server" /></td></tr>
<tr><td>Owner</td><td><asp:TextBox id="txtUserName" runat="server" autocomplete="off" /></td></tr>
<tr id="trViewRoles" runat="server"><td>View roles</td><td><upg:ucRolePicker id="RolePicker3" runat="server" /></td></tr>
<tr><td></td><td><asp:CheckBox id="chkDefaultAlbum" runat="server" Text="Default album" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
