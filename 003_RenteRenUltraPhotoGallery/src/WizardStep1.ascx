<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WizardStep1" %>
<asp:RadioButton id="rdoFullFeaturedFlash" runat="server" GroupName="Category" AutoPostBack="true" Text="Full featured flash" />
<asp:RadioButton id="rdoSimpleFlash" runat="server" GroupName="Category" AutoPostBack="true" Text="Simple flash" />
<asp:RadioButton id="rdoHtml" runat="server" GroupName="Category" AutoPostBack="true" Text="Html" />
<asp:RadioButtonList id="rdoPresentations" runat="server" />
<asp:Label id="lblTitle" runat="server" />
<asp:Label id="Label2" runat="server" />
<asp:Label id="Label1" runat="server" />
<asp:Button id="btnNextStep" runat="server" Text="Next step" />
<asp:DataList id="lstPresentations" runat="server" Visible="false"><ItemTemplate></ItemTemplate></asp:DataList>
