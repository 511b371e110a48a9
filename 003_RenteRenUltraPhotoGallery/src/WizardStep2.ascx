<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WizardStep2" %>
<asp:Label id="lblTitle" runat="server" />
<asp:Label id="Label2" runat="server" />
<asp:Label id="Label1" runat="server" />
<asp:Button id="btnNextStep" runat="server" Text="Next step" />
<asp:Label id="Label3" runat="server" />
<!-- TODO RegularExpressionValidator Regularexpressionvalidator7 -->
<!-- TODO RangeValidator RangeValidator20 -->
<asp:TextBox id="txtGalleryHeight" runat="server" />
<!-- TODO RegularExpressionValidator Regularexpressionvalidator6 -->
<!-- TODO RangeValidator RangeValidator19 -->
<asp:TextBox id="txtGalleryWidth" runat="server" />
<asp:Label id="plGalleryWidth" runat="server" Text="Gallery width" />
<asp:Label id="plGalleryHeight" runat="server" Text="Gallery height" />
<table id="tblGeneralSettings" runat="server"><tr><td></td></tr></table>
