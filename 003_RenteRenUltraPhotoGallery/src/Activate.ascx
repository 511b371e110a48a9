<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Activate" %>
<asp:LinkButton id="cmdUpdate" runat="server" Text="cmdUpdate" />
<asp:TextBox id="txtSerialNo" runat="server" />
<asp:Label id="lblEnterSerialNo" runat="server" />
<asp:Label id="lblMessage" runat="server" />
<asp:LinkButton id="cmdManual" runat="server" Text="cmdManual" />
<asp:LinkButton id="cmdCancel" runat="server" Text="cmdCancel" />
