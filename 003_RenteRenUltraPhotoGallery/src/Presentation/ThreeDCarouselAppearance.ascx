<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.ThreeDCarouselAppearance" %>
<table id="tblContainer" runat="server">
<tr><td>Background color</td><td><asp:TextBox id="bgcolor" runat="server" /></td></tr>
<tr><td>On click</td><td><asp:DropDownList id="onClick" runat="server"><asp:ListItem Value="lightbox">Lightbox</asp:ListItem><asp:ListItem Value="link">Link</asp:ListItem><asp:ListItem Value="none">None</asp:ListItem></asp:DropDownList></td></tr>
</table>
<div>Logo <asp:Image id="imgLogo" runat="server" /> <input type="file" id="fileLogo" runat="server" /> <asp:LinkButton id="cmdRemoveLogo" runat="server" Text="Remove" CausesValidation="false" /></div>
<div>Background <asp:Label id="lblbackground" runat="server" /> <input type="file" id="fileBackground" runat="server" /> <asp:LinkButton id="cmdRemoveBackground" runat="server" Text="Remove" CausesValidation="false" /></div>
<asp:LinkButton id="cmdUpdate" runat="server" Text="Update" /> <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" /> <asp:LinkButton id="cmdLoadDefault" runat="server" Text="Load default" CausesValidation="false" /> <asp:LinkButton id="cmdSaveAsDefault" runat="server" Text="Save as default" />
