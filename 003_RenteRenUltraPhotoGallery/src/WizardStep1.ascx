<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WizardStep1" %>
<asp:RadioButton id="rdoFullFeaturedFlash" runat="server" />
<asp:RadioButton id="rdoSimpleFlash" runat="server" />
<asp:RadioButton id="rdoHtml" runat="server" />
<asp:RadioButtonList id="rdoPresentations" runat="server" />
<asp:Label id="lblTitle" runat="server" />
<asp:Label id="Label2" runat="server" />
<asp:Label id="Label1" runat="server" />
<asp:Button id="btnNextStep" runat="server" Text="btnNextStep" />
<!-- TODO DataList lstPresentations -->
