<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.EditPhoto" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="TagPicker" Src="~/DesktopModules/UltraMediaGallery/TagPicker.ascx" %>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Albums.js") %>"></script>
<upg:Header id="ctlHeader" runat="server" />
<h3><asp:Label id="lblTitle" runat="server" /></h3>
<div class="UMGPhotoInfo">#<asp:Label id="lblPhotoId" runat="server" /> <asp:Label id="lblType" runat="server" /> <asp:Label id="lblMediaSize" runat="server" /> <asp:Label id="lblAlbum" runat="server" /> <asp:Label id="lblAuthor" runat="server" /> <asp:Label id="lblCreatedDate" runat="server" /></div>
<asp:HyperLink id="lnkPreview" runat="server" Target="_blank" />
<asp:Panel id="pnlCrop" runat="server"><asp:LinkButton id="lnkRotateLeft" runat="server" Text="Rotate left" CausesValidation="false" /> <asp:LinkButton id="lnkRotateRight" runat="server" Text="Rotate right" CausesValidation="false" /> <asp:LinkButton id="lnkAlbumLogo" runat="server" Text="Use as album logo" CausesValidation="false" /> <asp:LinkButton id="lnkSnipshot" runat="server" Text="Snipshot" CausesValidation="false" /> <asp:LinkButton id="lnkPicnik" runat="server" Text="Picnik" CausesValidation="false" /></asp:Panel>
<table class="UMGForm">
<tr><td>Title</td><td><asp:TextBox id="txtTitle" runat="server" /></td></tr>
<tr><td>Description</td><td><asp:RadioButton id="rdoBasic" runat="server" Text="Text" GroupName="DescriptionMode" AutoPostBack="true" Checked="true" /> <asp:RadioButton id="rdoHtml" runat="server" Text="HTML" GroupName="DescriptionMode" AutoPostBack="true" /> <asp:Label id="lblRichEditorHelp" runat="server" /><br />
<asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" Rows="4" /><asp:Panel id="pnlTextEditor" runat="server" Visible="false"><dnn:TextEditor id="ctlDescription" runat="server" /></asp:Panel></td></tr>
<tr><td>Tags</td><td><upg:TagPicker id="ctlTagPicker" runat="server" /></td></tr>
<tr id="trLink" runat="server"><td>Link</td><td><asp:Panel id="pnlCtlLink" runat="server"><dnn:UrlControl id="ctlLink" runat="server" /></asp:Panel><asp:Panel id="pnlRichLink" runat="server"><asp:HyperLink id="lnkLink" runat="server" Visible="false" /></asp:Panel></td></tr>
<tr id="trTakenDate" runat="server"><td>Taken</td><td><asp:Label id="lblTakenDate" runat="server" /></td></tr>
<tr><td>Thumbnail</td><td><input type="file" id="fileThumbnail" runat="server" /></td></tr>
</table>
<asp:Panel id="pnlMediaSource" runat="server"><table>
<tr id="trMediaUrl" runat="server"><td>Address</td><td><asp:TextBox id="txtMediaUrl" runat="server" /></td></tr>
<tr id="trMediaEmbedCode" runat="server"><td>Embed code</td><td><asp:TextBox id="txtEmbedCode" runat="server" TextMode="MultiLine" /></td></tr>
</table></asp:Panel>
<table><tr id="trDownload" runat="server"><td>Download</td><td><asp:HyperLink id="lnkDownload" runat="server" Text="Download" /> <asp:LinkButton id="lnkAttach" runat="server" Text="Attach" CausesValidation="false" /> <asp:LinkButton id="lnkDetach" runat="server" Text="Detach" CausesValidation="false" />
<asp:Panel id="pnlAddDownload" runat="server"><input type="file" id="fileDownload" runat="server" /> <asp:LinkButton id="lnkUpload" runat="server" Text="Upload" CausesValidation="false" /></asp:Panel></td></tr></table>
<asp:Panel id="pnlOptions" runat="server"><asp:CheckBox id="chkApproved" runat="server" Text="Approved" /></asp:Panel>
<asp:Panel id="pnlTransfer" runat="server">Move to <asp:DropDownList id="cboParentAlbum" runat="server" /> <asp:Button id="btnMove" runat="server" Text="Move" CausesValidation="false" /></asp:Panel>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnSave" runat="server" Text="Save" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" /> <asp:LinkButton id="lnkDelete" runat="server" Text="Delete" CausesValidation="false" />
