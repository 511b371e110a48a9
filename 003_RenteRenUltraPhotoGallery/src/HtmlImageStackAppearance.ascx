<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.HtmlImageStackAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<upg:ucColorPicker id="backgroundColor" runat="server" />
<asp:DropDownList id="playSpeed" runat="server"><asp:ListItem Value="2000">2000</asp:ListItem><asp:ListItem Value="3000">3000</asp:ListItem><asp:ListItem Value="5000">5000</asp:ListItem></asp:DropDownList>
<asp:CheckBox id="showCaption" runat="server" />
<asp:CheckBox id="showButtons" runat="server" />
<asp:CheckBox id="autoPlay" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
