<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ChooseFile" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Albums.js") %>"></script>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="lstDirectories" runat="server" AutoPostBack="true" />
<asp:ListBox id="lstFiles" runat="server" SelectionMode="Multiple" Rows="8" />
<asp:ListBox id="lstSelections" runat="server" Rows="8" />
<asp:CheckBox id="chkIncludeUMGFolders" runat="server" Text="Include gallery folders" AutoPostBack="true" />
<asp:Button id="btnRight" runat="server" Text="Right" />
<asp:Button id="btnLeft" runat="server" Text="Left" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:Button id="btnUpload" runat="server" Text="Upload" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
