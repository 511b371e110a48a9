<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.EditRssAlbum" %>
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
<upg:ucRolePicker id="RolePicker3" runat="server" />
<asp:TextBox id="txtDescription" runat="server" />
<asp:Label id="lblLastRefresh" runat="server" />
<asp:HyperLink id="lnkBgSound" runat="server" Text="Bg sound" />
<input type="file" id="fileMusic" runat="server" />
<asp:Image id="imgLogo" runat="server" />
<asp:TextBox id="txtAudioCaption" runat="server" />
<asp:CheckBox id="chkAutoResizing" runat="server" Text="Auto resizing" />
<asp:CheckBox id="chkDefaultAlbum" runat="server" Text="Default album" />
<asp:Panel id="pnlCurrentMp3" runat="server"></asp:Panel>
<asp:Panel id="pnlUploadMp3" runat="server"></asp:Panel>
<asp:TextBox id="txtUserName" runat="server" />
<table><tr id="trParentAlbums" runat="server"><td></td></tr></table>
<asp:TextBox id="txtRssUrl" runat="server" />
<table><tr id="trViewRoles" runat="server"><td></td></tr></table>
<table><tr id="trRefresh" runat="server"><td></td></tr></table>
<asp:HyperLink id="lnkSeeMedias" runat="server" Text="See medias" />
<asp:Button id="btnUploadMusic" runat="server" Text="Upload music" />
<asp:Button id="cmdRemoveMusic" runat="server" Text="Remove music" CausesValidation="false" />
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:LinkButton id="lnkDelete" runat="server" Text="Delete" CausesValidation="false" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:DropDownList id="lstParentAlbums" runat="server" />
<asp:LinkButton id="cmdRefreshNow" runat="server" Text="Refresh now" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
