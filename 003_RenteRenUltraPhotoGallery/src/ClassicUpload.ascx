<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ClassicUpload" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Albums.js") %>"></script>
<upg:Header id="ctlHeader" runat="server" />
<table class="UMGForm">
<tr><td>Album</td><td><asp:DropDownList id="cboParentAlbum" runat="server" /></td></tr>
<tr><td>Files</td><td><input type="file" name="file1" /><br /><input type="file" name="file2" /><br /><input type="file" name="file3" /></td></tr>
</table>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnUpload" runat="server" Text="Upload" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
