<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Activate" %>
<asp:LinkButton id="cmdUpdate" runat="server" Text="Update" />
<asp:TextBox id="txtSerialNo" runat="server" />
<asp:Label id="lblEnterSerialNo" runat="server" />
<asp:Label id="lblMessage" runat="server" />
<asp:LinkButton id="cmdManual" runat="server" Text="Manual" />
<asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" />
