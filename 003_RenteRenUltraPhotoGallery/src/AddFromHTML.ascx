<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AddFromHTML" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Albums.js") %>"></script>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:Button id="btnUpload" runat="server" Text="Upload" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:TextBox id="txtHtmlContent" runat="server" TextMode="MultiLine" Rows="6" Columns="60" />
<asp:TextBox id="txtTitle" runat="server" />
<asp:RadioButtonList id="rdoMediaType" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="video" Selected="True">Video</asp:ListItem><asp:ListItem Value="audio">Audio</asp:ListItem><asp:ListItem Value="flash">Flash</asp:ListItem></asp:RadioButtonList>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
