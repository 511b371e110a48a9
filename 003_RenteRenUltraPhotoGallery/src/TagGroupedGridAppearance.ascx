<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagGroupedGridAppearance" %>
<%@ Register TagPrefix="upg" TagName="TagPicker" Src="~/DesktopModules/UltraMediaGallery/TagPicker.ascx" %>
<upg:TagPicker id="ctlTagPicker" runat="server" />
<asp:DropDownList id="cboNumberOfImages" runat="server"><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="6">6</asp:ListItem><asp:ListItem Value="8">8</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboNumberOfImages2" runat="server"><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="8">8</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem></asp:DropDownList>
<asp:TextBox id="txtMediaWidth" runat="server" />
<asp:TextBox id="txtMediaHeight" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
