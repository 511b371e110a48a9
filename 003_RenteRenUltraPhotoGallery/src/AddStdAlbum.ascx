<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AddStdAlbum" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<upg:Header id="ctlHeader" runat="server" />
<h3><asp:Label id="lblTitle" runat="server" /></h3>
<table class="UMGForm">
<tr><td><dnn:LabelControl id="plTitle" runat="server" ResourceKey="Title" /></td><td><asp:TextBox id="txtTitle" runat="server" /></td></tr>
<tr><td><dnn:LabelControl id="plDescription" runat="server" ResourceKey="Description" /></td><td><asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" /></td></tr>
<tr id="trParentAlbums" runat="server"><td><dnn:LabelControl id="plParentAlbum" runat="server" ResourceKey="ParentAlbum" /></td><td><asp:DropDownList id="lstParentAlbums" runat="server" /></td></tr>
<tr><td><dnn:LabelControl id="plServerFolder" runat="server" ResourceKey="ServerFolder" /></td><td><asp:TextBox id="txtServerFolder" runat="server" /></td></tr>
<tr><td><dnn:LabelControl id="plThumbnail" runat="server" ResourceKey="ThumbnailSize" /></td><td><asp:TextBox id="txtThumbnailWidth" runat="server" Columns="4" /> x <asp:TextBox id="txtThumbnailHeight" runat="server" Columns="4" /></td></tr>
<tr><td><asp:CheckBox id="chkAutoResizing" runat="server" Checked="true" Text="Resize photos to at most" /></td><td><asp:TextBox id="txtMaxPhotoWidth" runat="server" Columns="4" /> x <asp:TextBox id="txtMaxPhotoHeight" runat="server" Columns="4" /></td></tr>
<tr><td></td><td><asp:CheckBox id="chkNeedApproval" runat="server" Text="Approval needed" /> <asp:CheckBox id="chkDefaultAlbum" runat="server" Text="Default album" /></td></tr>
<tr id="trOwner" runat="server"><td><dnn:LabelControl id="plOwner" runat="server" ResourceKey="Owner" /></td><td><asp:TextBox id="txtUserName" runat="server" autocomplete="off" /></td></tr>
<tr id="trViewRoles" runat="server"><td><dnn:LabelControl id="plViewRoles" runat="server" ResourceKey="ViewRoles" /></td><td><upg:ucRolePicker id="RolePicker3" runat="server" /></td></tr>
<tr id="trAddRoles" runat="server"><td><dnn:LabelControl id="plAddRoles" runat="server" ResourceKey="AddRoles" /></td><td><upg:ucRolePicker id="RolePicker1" runat="server" /></td></tr>
<tr id="trManageRoles" runat="server"><td><dnn:LabelControl id="plManageRoles" runat="server" ResourceKey="ManageRoles" /></td><td><upg:ucRolePicker id="RolePicker2" runat="server" /></td></tr>
<tr id="trApprovalRoles" runat="server"><td><dnn:LabelControl id="plApprovalRoles" runat="server" ResourceKey="ApprovalRoles" /></td><td><upg:ucRolePicker id="RolePicker4" runat="server" /></td></tr>
</table>
<asp:Label id="lblAdvancedOptions" runat="server" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnSave" runat="server" Text="Save" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
