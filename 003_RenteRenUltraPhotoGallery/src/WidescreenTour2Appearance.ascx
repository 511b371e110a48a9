<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WidescreenTour2Appearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<table>
<tr><td>Background color</td><td><upg:ucColorPicker id="backgroundColor" runat="server" /></td></tr>
<tr><td>Album menu width (pixels)</td><td><asp:DropDownList id="menuWidth" runat="server"><asp:ListItem Value="150">150</asp:ListItem><asp:ListItem Value="200">200</asp:ListItem><asp:ListItem Value="250">250</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Time per photo (milliseconds)</td><td><asp:DropDownList id="playSpeed" runat="server"><asp:ListItem Value="3000">3000</asp:ListItem><asp:ListItem Value="4000">4000</asp:ListItem><asp:ListItem Value="6000">6000</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Album menu</td><td><asp:DropDownList id="showMenu" runat="server"><asp:ListItem Value="true">Show</asp:ListItem><asp:ListItem Value="false">Hide</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Caption position</td><td><asp:DropDownList id="captionStyle" runat="server"><asp:ListItem Value="bottom">Bottom</asp:ListItem><asp:ListItem Value="top">Top</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Fold and buttons</td><td><asp:DropDownList id="foldAndButtons" runat="server"><asp:ListItem Value="show">Show</asp:ListItem><asp:ListItem Value="hide">Hide</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Play automatically</td><td><asp:CheckBox id="autoPlay" runat="server" /></td></tr>
<tr><td>Start again after the last photo</td><td><asp:CheckBox id="loopPlay" runat="server" /></td></tr>
<tr><td>Hide automatically</td><td><asp:CheckBox id="autoHide" runat="server" /></td></tr>
<tr><td>Play videos automatically</td><td><asp:CheckBox id="autoPlaysVideo" runat="server" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
