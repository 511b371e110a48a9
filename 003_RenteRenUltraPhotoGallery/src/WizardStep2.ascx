<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WizardStep2" %>
<asp:Label id="lblTitle" runat="server" />
<asp:Label id="Label2" runat="server" />
<asp:Label id="Label1" runat="server" />
<asp:Button id="btnNextStep" runat="server" Text="Next step" />
<asp:Label id="Label3" runat="server" />
<asp:RegularExpressionValidator id="Regularexpressionvalidator7" runat="server" ControlToValidate="txtGalleryHeight" ValidationExpression="-?[0-9]+" Display="Dynamic" ErrorMessage="*" />
<asp:RangeValidator id="RangeValidator20" runat="server" ControlToValidate="txtGalleryHeight" Type="Integer" MinimumValue="-1" MaximumValue="5000" Display="Dynamic" ErrorMessage="*" />
<asp:TextBox id="txtGalleryHeight" runat="server" />
<asp:RegularExpressionValidator id="Regularexpressionvalidator6" runat="server" ControlToValidate="txtGalleryWidth" ValidationExpression="-?[0-9]+" Display="Dynamic" ErrorMessage="*" />
<asp:RangeValidator id="RangeValidator19" runat="server" ControlToValidate="txtGalleryWidth" Type="Integer" MinimumValue="-1" MaximumValue="5000" Display="Dynamic" ErrorMessage="*" />
<asp:TextBox id="txtGalleryWidth" runat="server" />
<asp:Label id="plGalleryWidth" runat="server" Text="Gallery width" />
<asp:Label id="plGalleryHeight" runat="server" Text="Gallery height" />
<table id="tblGeneralSettings" runat="server"><tr><td></td></tr></table>
