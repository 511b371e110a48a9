<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.AddFromHTML" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:Button id="btnUpload" runat="server" Text="Upload" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:TextBox id="txtHtmlContent" runat="server" />
<asp:TextBox id="txtTitle" runat="server" />
<asp:RadioButtonList id="rdoMediaType" runat="server" />
<asp:RadioButtonList id="optInfo" runat="server" />
