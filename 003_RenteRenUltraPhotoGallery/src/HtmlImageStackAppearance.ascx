<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.HtmlImageStackAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<table>
<tr><td>Background color</td><td><upg:ucColorPicker id="backgroundColor" runat="server" /></td></tr>
<tr><td>Time per image (milliseconds)</td><td><asp:DropDownList id="playSpeed" runat="server"><asp:ListItem Value="2000">2000</asp:ListItem><asp:ListItem Value="3000">3000</asp:ListItem><asp:ListItem Value="5000">5000</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Show caption</td><td><asp:CheckBox id="showCaption" runat="server" /></td></tr>
<tr><td>Show buttons</td><td><asp:CheckBox id="showButtons" runat="server" /></td></tr>
<tr><td>Play automatically</td><td><asp:CheckBox id="autoPlay" runat="server" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
