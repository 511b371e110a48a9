<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagGroupedGridAppearance" %>
<%@ Register TagPrefix="upg" TagName="TagPicker" Src="~/DesktopModules/UltraMediaGallery/TagPicker.ascx" %>
<upg:TagPicker id="ctlTagPicker" runat="server" />
<asp:TextBox id="txtMediaWidth" runat="server" />
<asp:TextBox id="txtMediaHeight" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
