<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ucRolePicker" %>
<!-- TODO DataList rptRoles -->
<asp:Label id="lblUsers" runat="server" />
<asp:Panel id="pnlUsers" runat="server"></asp:Panel>
<asp:TextBox id="txtUsers" runat="server" />
