<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.CopyAndPaste" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Albums.js") %>"></script>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<div class="UMGApplet"><object type="application/x-java-applet" width="400" height="200"><param name="code" value="wjhk.jupload2.JUploadApplet" /><param name="postURL" value="<%= ResolveUrl("jUpload.aspx") %>?ModuleId=<%= ModuleId %>&amp;Session=<%= SessionId %>&amp;AlbumId=" /></object></div>
<table class="UMGForm">
<tr><td>Title</td><td><input type="text" name="title1" /></td></tr>
<tr><td>Description</td><td><textarea name="description1" rows="3" cols="40"></textarea></td></tr>
<tr><td>Tags</td><td><input type="text" name="tag1" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
