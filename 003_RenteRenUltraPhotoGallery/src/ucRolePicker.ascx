<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ucRolePicker" %>
<asp:DataList id="rptRoles" runat="server" RepeatDirection="Horizontal" RepeatColumns="4"><ItemTemplate><asp:CheckBox id="chkPermission" runat="server" Text='<%# Container.DataItem %>' /></ItemTemplate></asp:DataList>
<asp:Panel id="pnlUsers" runat="server"><asp:Label id="lblUsers" runat="server" /> <asp:TextBox id="txtUsers" runat="server" /></asp:Panel>
