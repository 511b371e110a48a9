<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AddFromURL" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Albums.js") %>"></script>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<div>Addresses<br /><input type="text" name="file" size="60" /><br /><input type="text" name="file" size="60" /><br /><input type="text" name="file" size="60" /></div>
<asp:Button id="btnUpload" runat="server" Text="Upload" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
