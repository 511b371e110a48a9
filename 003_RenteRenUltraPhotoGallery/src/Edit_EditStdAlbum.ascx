<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.EditStdAlbum" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<upg:Header id="ctlHeader" runat="server" />
<h3><asp:Label id="lblTitle" runat="server" /></h3>
<div class="UMGAlbumInfo">#<asp:Label id="lblAlbumId" runat="server" /> <asp:Label id="lblAuthor" runat="server" /> <asp:Label id="lblCreatedDate" runat="server" /> <asp:Label id="lblLastModifiedDate" runat="server" /> <asp:Label id="lblMedias" runat="server" /> <asp:HyperLink id="lnkSeeMedias" runat="server" Text="Manage" /></div>
<table class="UMGForm">
<tr><td><dnn:LabelControl id="plTitle" runat="server" ResourceKey="Title" /></td><td><asp:TextBox id="txtTitle" runat="server" /></td></tr>
<tr><td><dnn:LabelControl id="plDescription" runat="server" ResourceKey="Description" /></td><td><asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" /></td></tr>
<tr id="trParentAlbums" runat="server"><td><dnn:LabelControl id="plParentAlbum" runat="server" ResourceKey="ParentAlbum" /></td><td><asp:DropDownList id="lstParentAlbums" runat="server" /></td></tr>
<tr id="trServerFolder" runat="server"><td><dnn:LabelControl id="plServerFolder" runat="server" ResourceKey="ServerFolder" /></td><td><asp:TextBox id="txtServerFolder" runat="server" /></td></tr>
<tr><td><dnn:LabelControl id="plLogo" runat="server" ResourceKey="Logo" /></td><td><asp:Image id="imgLogo" runat="server" /> <asp:LinkButton id="cmdRemoveTn" runat="server" Text="Remove" CausesValidation="false" />
<asp:Panel id="pnlUploadLogo" runat="server"><input type="file" id="fileLogo" runat="server" /> <asp:Button id="btnUploadLogo" runat="server" Text="Upload logo" CausesValidation="false" /></asp:Panel></td></tr>
<tr><td><dnn:LabelControl id="plThumbnail" runat="server" ResourceKey="ThumbnailSize" /></td><td><asp:TextBox id="txtThumbnailWidth" runat="server" Columns="4" /> x <asp:TextBox id="txtThumbnailHeight" runat="server" Columns="4" /></td></tr>
<tr><td><asp:CheckBox id="chkAutoResizing" runat="server" Text="Resize photos to at most" /></td><td><asp:TextBox id="txtMaxPhotoWidth" runat="server" Columns="4" /> x <asp:TextBox id="txtMaxPhotoHeight" runat="server" Columns="4" /></td></tr>
<tr><td></td><td><asp:CheckBox id="chkNeedApproval" runat="server" Text="Approval needed" /> <asp:CheckBox id="chkDefaultAlbum" runat="server" Text="Default album" /></td></tr>
<tr id="trOwner" runat="server"><td><dnn:LabelControl id="plOwner" runat="server" ResourceKey="Owner" /></td><td><asp:TextBox id="txtUserName" runat="server" autocomplete="off" /></td></tr>
<tr><td><dnn:LabelControl id="plMusic" runat="server" ResourceKey="BackgroundMusic" /></td><td><asp:Panel id="pnlBackgroundMusic" runat="server">
<asp:Panel id="pnlCurrentMp3" runat="server"><asp:HyperLink id="lnkBgSound" runat="server" /> <asp:TextBox id="txtAudioCaption" runat="server" /> <asp:Button id="cmdRemoveMusic" runat="server" Text="Remove" CausesValidation="false" /></asp:Panel>
<asp:Panel id="pnlUploadMp3" runat="server"><input type="file" id="fileMusic" runat="server" /> <asp:Button id="btnUploadMusic" runat="server" Text="Upload music" CausesValidation="false" /></asp:Panel>
</asp:Panel><asp:Label id="lblMp3NotSupported" runat="server" /></td></tr>
<tr id="trViewRoles" runat="server"><td><dnn:LabelControl id="plViewRoles" runat="server" ResourceKey="ViewRoles" /></td><td><upg:ucRolePicker id="RolePicker3" runat="server" /></td></tr>
<tr id="trAddRoles" runat="server"><td><dnn:LabelControl id="plAddRoles" runat="server" ResourceKey="AddRoles" /></td><td><upg:ucRolePicker id="RolePicker1" runat="server" /></td></tr>
<tr id="trManageRoles" runat="server"><td><dnn:LabelControl id="plManageRoles" runat="server" ResourceKey="ManageRoles" /></td><td><upg:ucRolePicker id="RolePicker2" runat="server" /></td></tr>
<tr id="trApprovalRoles" runat="server"><td><dnn:LabelControl id="plApprovalRoles" runat="server" ResourceKey="ApprovalRoles" /></td><td><upg:ucRolePicker id="RolePicker4" runat="server" /></td></tr>
</table>
<asp:Label id="lblAdvancedOptions" runat="server" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnSave" runat="server" Text="Save" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" /> <asp:LinkButton id="lnkDelete" runat="server" Text="Delete" CausesValidation="false" />
