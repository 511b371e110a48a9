<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TiltViewerAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<asp:DropDownList id="cboRows" runat="server" />
<asp:DropDownList id="cboColumns" runat="server" />
<upg:ucColorPicker id="backColor" runat="server" />
<asp:CheckBox id="chkUseReloadButton" runat="server" />
<asp:TextBox id="txtLinkLabel" runat="server" />
<table><tr id="trAmazonS3" runat="server"><td></td></tr></table>
<asp:LinkButton id="lnkUpload" runat="server" Text="lnkUpload" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
