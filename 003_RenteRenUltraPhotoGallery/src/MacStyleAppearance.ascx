<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MacStyleAppearance" %>
<table id="tblContainer" runat="server">
<tr><td>Background color</td><td><asp:TextBox id="bgcolor" runat="server" /></td></tr>
<tr><td>iPhone frame</td><td><asp:CheckBox id="useIPhoneFrame" runat="server" /></td></tr>
</table>
<asp:LinkButton id="cmdUpdate" runat="server" Text="Update" /> <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" /> <asp:LinkButton id="cmdLoadDefault" runat="server" Text="Load default" CausesValidation="false" /> <asp:LinkButton id="cmdSaveAsDefault" runat="server" Text="Save as default" />
