<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.RandomPositionAppearance" %>
<table id="tblContainer" runat="server">
<tr><td>Background color</td><td><asp:TextBox id="bgcolor" runat="server" /></td></tr>
</table>
<div>Background <asp:Label id="lblbackground" runat="server" /> <input type="file" id="background" runat="server" /> <asp:LinkButton id="cmdRemoveBackground" runat="server" Text="Remove" CausesValidation="false" /></div>
<asp:LinkButton id="cmdUpdate" runat="server" Text="Update" /> <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" /> <asp:LinkButton id="cmdLoadDefault" runat="server" Text="Load default" CausesValidation="false" /> <asp:LinkButton id="cmdSaveAsDefault" runat="server" Text="Save as default" />
