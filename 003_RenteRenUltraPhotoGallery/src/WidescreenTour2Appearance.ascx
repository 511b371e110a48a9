<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WidescreenTour2Appearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<upg:ucColorPicker id="backgroundColor" runat="server" />
<asp:DropDownList id="menuWidth" runat="server" />
<asp:DropDownList id="playSpeed" runat="server" />
<asp:DropDownList id="showMenu" runat="server" />
<asp:DropDownList id="captionStyle" runat="server" />
<asp:DropDownList id="foldAndButtons" runat="server" />
<asp:CheckBox id="autoPlay" runat="server" />
<asp:CheckBox id="loopPlay" runat="server" />
<asp:CheckBox id="autoHide" runat="server" />
<asp:CheckBox id="autoPlaysVideo" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
