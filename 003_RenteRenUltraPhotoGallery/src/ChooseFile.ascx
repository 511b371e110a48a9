<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ChooseFile" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="lstDirectories" runat="server" />
<asp:ListBox id="lstFiles" runat="server" />
<asp:ListBox id="lstSelections" runat="server" />
<asp:CheckBox id="chkIncludeUMGFolders" runat="server" />
<asp:Button id="btnRight" runat="server" Text="btnRight" />
<asp:Button id="btnLeft" runat="server" Text="btnLeft" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:Button id="btnUpload" runat="server" Text="btnUpload" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
<asp:RadioButtonList id="optInfo" runat="server" />
