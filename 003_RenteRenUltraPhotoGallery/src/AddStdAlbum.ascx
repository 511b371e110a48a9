<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AddStdAlbum" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<asp:RadioButtonList id="optInfo" runat="server" />
<upg:Header id="ctlHeader" runat="server" />
<asp:Label id="lblTitle" runat="server" />
<upg:ucRolePicker id="RolePicker1" runat="server" />
<upg:ucRolePicker id="RolePicker2" runat="server" />
<upg:ucRolePicker id="RolePicker3" runat="server" />
<asp:DropDownList id="lstParentAlbums" runat="server" />
<upg:ucRolePicker id="RolePicker4" runat="server" />
<asp:TextBox id="txtTitle" runat="server" />
<asp:TextBox id="txtDescription" runat="server" />
<asp:TextBox id="txtServerFolder" runat="server" />
<asp:TextBox id="txtThumbnailWidth" runat="server" />
<asp:TextBox id="txtThumbnailHeight" runat="server" />
<asp:CheckBox id="chkAutoResizing" runat="server" />
<asp:TextBox id="txtMaxPhotoWidth" runat="server" />
<asp:TextBox id="txtMaxPhotoHeight" runat="server" />
<asp:CheckBox id="chkDefaultAlbum" runat="server" />
<asp:TextBox id="txtUserName" runat="server" />
<asp:CheckBox id="chkNeedApproval" runat="server" />
<table><tr id="trParentAlbums" runat="server"><td></td></tr></table>
<table><tr id="trViewRoles" runat="server"><td></td></tr></table>
<table><tr id="trAddRoles" runat="server"><td></td></tr></table>
<table><tr id="trManageRoles" runat="server"><td></td></tr></table>
<table><tr id="trApprovalRoles" runat="server"><td></td></tr></table>
<table><tr id="trOwner" runat="server"><td></td></tr></table>
<asp:Label id="lblAdvancedOptions" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
