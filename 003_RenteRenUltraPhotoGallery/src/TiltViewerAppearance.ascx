<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TiltViewerAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<asp:DropDownList id="cboRows" runat="server"><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboColumns" runat="server"><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:DropDownList>
<upg:ucColorPicker id="backColor" runat="server" />
<asp:CheckBox id="chkUseReloadButton" runat="server" />
<asp:TextBox id="txtLinkLabel" runat="server" />
<table><tr id="trAmazonS3" runat="server" visible="false"><td><asp:LinkButton id="lnkUpload" runat="server" Text="lnkUpload" /></td></tr></table>
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
