<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MediaLibraryAppearance" %>
<asp:DropDownList id="rdoTheme" runat="server" />
<asp:DropDownList id="rdoWrapperClass" runat="server" />
<asp:DropDownList id="lstGroupMediaBy" runat="server" />
<asp:DropDownList id="lstDefaultChoices" runat="server" />
<asp:DropDownList id="lstGroupDate" runat="server" />
<asp:TextBox id="txtDefaultChoices" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
