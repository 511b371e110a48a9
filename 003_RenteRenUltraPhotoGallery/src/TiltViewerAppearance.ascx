<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TiltViewerAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<table>
<tr><td>Rows</td><td><asp:DropDownList id="cboRows" runat="server"><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Columns</td><td><asp:DropDownList id="cboColumns" runat="server"><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Background color</td><td><upg:ucColorPicker id="backColor" runat="server" /></td></tr>
<tr><td>Show reload button</td><td><asp:CheckBox id="chkUseReloadButton" runat="server" /></td></tr>
<tr><td>Link text (empty: Open)</td><td><asp:TextBox id="txtLinkLabel" runat="server" /></td></tr>
<tr id="trAmazonS3" runat="server" visible="false"><td>Storage bucket</td><td><asp:LinkButton id="lnkUpload" runat="server" Text="Upload crossdomain.xml" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
