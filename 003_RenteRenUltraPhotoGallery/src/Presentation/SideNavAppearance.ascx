<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.SideNavAppearance" %>
<table id="tblContainer" runat="server">
<tr><td>Background color</td><td><asp:TextBox id="bgcolor" runat="server" /></td></tr>
<tr><td>Transition</td><td><asp:DropDownList id="transition" runat="server"><asp:ListItem Value="fade">Fade</asp:ListItem><asp:ListItem Value="slide">Slide</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>On click</td><td><asp:DropDownList id="onClick" runat="server"><asp:ListItem Value="lightbox">Lightbox</asp:ListItem><asp:ListItem Value="link">Link</asp:ListItem><asp:ListItem Value="none">None</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Thumbnails</td><td><asp:DropDownList id="thumbnailPosition" runat="server"><asp:ListItem Value="left">Left</asp:ListItem><asp:ListItem Value="right">Right</asp:ListItem></asp:DropDownList></td></tr>
</table>
<asp:LinkButton id="cmdUpdate" runat="server" Text="Update" /> <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" /> <asp:LinkButton id="cmdLoadDefault" runat="server" Text="Load default" CausesValidation="false" /> <asp:LinkButton id="cmdSaveAsDefault" runat="server" Text="Save as default" />
