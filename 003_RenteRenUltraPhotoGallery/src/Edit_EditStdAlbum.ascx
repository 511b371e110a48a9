<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.EditStdAlbum" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:Label id="lblMedias" runat="server" />
<asp:Label id="lblLastModifiedDate" runat="server" />
<asp:Label id="lblCreatedDate" runat="server" />
<asp:Label id="lblAuthor" runat="server" />
<asp:Label id="lblTitle" runat="server" />
<asp:Label id="lblAlbumId" runat="server" />
<asp:Panel id="pnlBackgroundMusic" runat="server"></asp:Panel>
<upg:ucRolePicker id="RolePicker1" runat="server" />
<upg:ucRolePicker id="RolePicker2" runat="server" />
<upg:ucRolePicker id="RolePicker3" runat="server" />
<upg:ucRolePicker id="RolePicker4" runat="server" />
<asp:TextBox id="txtDescription" runat="server" />
<asp:TextBox id="txtServerFolder" runat="server" />
<asp:HyperLink id="lnkBgSound" runat="server" />
<asp:TextBox id="txtThumbnailWidth" runat="server" />
<asp:TextBox id="txtThumbnailHeight" runat="server" />
<input type="file" id="fileLogo" runat="server" />
<asp:Button id="btnUploadLogo" runat="server" Text="btnUploadLogo" />
<input type="file" id="fileMusic" runat="server" />
<asp:Button id="btnUploadMusic" runat="server" Text="btnUploadMusic" />
<asp:Button id="cmdRemoveMusic" runat="server" Text="cmdRemoveMusic" />
<asp:Image id="imgLogo" runat="server" />
<asp:TextBox id="txtAudioCaption" runat="server" />
<asp:CheckBox id="chkAutoResizing" runat="server" />
<asp:TextBox id="txtMaxPhotoWidth" runat="server" />
<asp:TextBox id="txtMaxPhotoHeight" runat="server" />
<asp:CheckBox id="chkDefaultAlbum" runat="server" />
<asp:TextBox id="txtUserName" runat="server" />
<asp:Label id="lblMp3NotSupported" runat="server" />
<asp:CheckBox id="chkNeedApproval" runat="server" />
<asp:TextBox id="txtTitle" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<table><tr id="trParentAlbums" runat="server"><td></td></tr></table>
<table><tr id="trServerFolder" runat="server"><td></td></tr></table>
<table><tr id="trViewRoles" runat="server"><td></td></tr></table>
<table><tr id="trAddRoles" runat="server"><td></td></tr></table>
<table><tr id="trManageRoles" runat="server"><td></td></tr></table>
<table><tr id="trApprovalRoles" runat="server"><td></td></tr></table>
<table><tr id="trOwner" runat="server"><td></td></tr></table>
<asp:DropDownList id="lstParentAlbums" runat="server" />
<asp:Panel id="pnlUploadLogo" runat="server"></asp:Panel>
<asp:Panel id="pnlCurrentMp3" runat="server"></asp:Panel>
<asp:Panel id="pnlUploadMp3" runat="server"></asp:Panel>
<asp:LinkButton id="lnkDelete" runat="server" Text="lnkDelete" />
<asp:Label id="lblAdvancedOptions" runat="server" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
<asp:HyperLink id="lnkSeeMedias" runat="server" />
<asp:LinkButton id="cmdRemoveTn" runat="server" Text="cmdRemoveTn" />
<asp:RadioButtonList id="optInfo" runat="server" />
