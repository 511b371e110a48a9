<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.ShadowViewerAppearance" %>
<table id="tblContainer" runat="server">
<tr><td>Background color</td><td><asp:TextBox id="bgcolor" runat="server" /></td></tr>
<tr><td>Captions</td><td><asp:DropDownList id="showCaption" runat="server"><asp:ListItem Value="true">Show</asp:ListItem><asp:ListItem Value="false">Hide</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>On click</td><td><asp:DropDownList id="onClick" runat="server"><asp:ListItem Value="lightbox">Lightbox</asp:ListItem><asp:ListItem Value="link">Link</asp:ListItem><asp:ListItem Value="none">None</asp:ListItem></asp:DropDownList></td></tr>
</table>
<asp:LinkButton id="cmdUpdate" runat="server" Text="Update" /> <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" /> <asp:LinkButton id="cmdLoadDefault" runat="server" Text="Load default" CausesValidation="false" /> <asp:LinkButton id="cmdSaveAsDefault" runat="server" Text="Save as default" />
