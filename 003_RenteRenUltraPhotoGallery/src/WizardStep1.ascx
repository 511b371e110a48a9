<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WizardStep1" %>
<asp:RadioButton id="rdoFullFeaturedFlash" runat="server" Text="Full featured flash" />
<asp:RadioButton id="rdoSimpleFlash" runat="server" Text="Simple flash" />
<asp:RadioButton id="rdoHtml" runat="server" Text="Html" />
<asp:RadioButtonList id="rdoPresentations" runat="server" />
<asp:Label id="lblTitle" runat="server" />
<asp:Label id="Label2" runat="server" />
<asp:Label id="Label1" runat="server" />
<asp:Button id="btnNextStep" runat="server" Text="Next step" />
<!-- TODO DataList lstPresentations -->
