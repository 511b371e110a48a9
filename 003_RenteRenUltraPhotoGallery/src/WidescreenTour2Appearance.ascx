<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WidescreenTour2Appearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<upg:ucColorPicker id="backgroundColor" runat="server" />
<asp:DropDownList id="menuWidth" runat="server"><asp:ListItem Value="150">150</asp:ListItem><asp:ListItem Value="200">200</asp:ListItem><asp:ListItem Value="250">250</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="playSpeed" runat="server"><asp:ListItem Value="3000">3000</asp:ListItem><asp:ListItem Value="4000">4000</asp:ListItem><asp:ListItem Value="6000">6000</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="showMenu" runat="server"><asp:ListItem Value="true">Show</asp:ListItem><asp:ListItem Value="false">Hide</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="captionStyle" runat="server"><asp:ListItem Value="bottom">Bottom</asp:ListItem><asp:ListItem Value="top">Top</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="foldAndButtons" runat="server"><asp:ListItem Value="show">Show</asp:ListItem><asp:ListItem Value="hide">Hide</asp:ListItem></asp:DropDownList>
<asp:CheckBox id="autoPlay" runat="server" />
<asp:CheckBox id="loopPlay" runat="server" />
<asp:CheckBox id="autoHide" runat="server" />
<asp:CheckBox id="autoPlaysVideo" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
