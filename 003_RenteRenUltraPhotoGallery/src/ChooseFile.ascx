<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ChooseFile" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="lstDirectories" runat="server" />
<asp:ListBox id="lstFiles" runat="server" />
<asp:ListBox id="lstSelections" runat="server" />
<asp:CheckBox id="chkIncludeUMGFolders" runat="server" Text="Include umgfolders" />
<asp:Button id="btnRight" runat="server" Text="Right" />
<asp:Button id="btnLeft" runat="server" Text="Left" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:Button id="btnUpload" runat="server" Text="Upload" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:RadioButtonList id="optInfo" runat="server" />
