<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagGroupedGridAppearance" %>
<%@ Register TagPrefix="upg" TagName="TagPicker" Src="~/DesktopModules/UltraMediaGallery/TagPicker.ascx" %>
<table>
<tr><td>Tags shown as groups</td><td><upg:TagPicker id="ctlTagPicker" runat="server" /></td></tr>
<tr><td>Items per group</td><td><asp:DropDownList id="cboNumberOfImages" runat="server"><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="6">6</asp:ListItem><asp:ListItem Value="8">8</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Items per page of a tag's full list</td><td><asp:DropDownList id="cboNumberOfImages2" runat="server"><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="8">8</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Media width in the full list (pixels)</td><td><asp:TextBox id="txtMediaWidth" runat="server" /></td></tr>
<tr><td>Video and audio height in the full list (pixels)</td><td><asp:TextBox id="txtMediaHeight" runat="server" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
