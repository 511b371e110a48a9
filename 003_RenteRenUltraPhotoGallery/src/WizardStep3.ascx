<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.WizardStep3" %>
<asp:Label id="lblTitle" runat="server" />
<asp:Label id="Label2" runat="server" />
<asp:Label id="Label1" runat="server" />
<asp:Button id="btnNextStep" runat="server" Text="Next step" />
<asp:RadioButton id="rbWebUpload" runat="server" GroupName="Source" Text="Web upload" />
<asp:Label id="lblWebUpload" runat="server" />
<asp:Label id="Label3" runat="server" />
<asp:RadioButton id="rbRssSubscription" runat="server" GroupName="Source" Text="Rss subscription" />
<asp:Label id="Label4" runat="server" />
<asp:Label id="Label5" runat="server" />
<asp:RadioButton id="rbServerDirectory" runat="server" GroupName="Source" Text="Server directory" />
<asp:Label id="Label6" runat="server" />
<asp:Label id="Label7" runat="server" />
