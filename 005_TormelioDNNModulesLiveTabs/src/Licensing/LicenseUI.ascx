<%@ Control Language="C#" AutoEventWireup="true" Inherits="Tormelio.DNN.Modules.LiveTabs.Licensing.LicenseUI" %>
<h2><asp:Label id="lTitle" runat="server" /></h2>
<div><asp:Label id="lStatus" runat="server" /></div>
<asp:ImageButton id="bContinue" runat="server" AlternateText="Continue" Visible="false" />
<asp:MultiView id="mView" runat="server" ActiveViewIndex="0">
  <asp:View id="viewMenu" runat="server">
    <asp:ImageButton id="bPurchaseKey" runat="server" AlternateText="Purchase License" />
    <asp:ImageButton id="bRequestKey" runat="server" AlternateText="Request Activation Key" />
    <asp:ImageButton id="bApplyKey" runat="server" AlternateText="Apply Activation Key" />
    <div><asp:Label id="lEdition" runat="server" /></div>
  </asp:View>
  <asp:View id="viewRequestKey" runat="server">
    <asp:Label id="Label1" runat="server" Text="Email:" AssociatedControlID="tbEmail" /> <asp:TextBox id="tbEmail" runat="server" />
    <asp:ImageButton id="bRequestKeySubmit" runat="server" AlternateText="Submit" />
    <asp:ImageButton id="bRequestKeyCancel" runat="server" AlternateText="Cancel" />
  </asp:View>
  <asp:View id="viewApplyKey" runat="server">
    <asp:Label id="Label2" runat="server" Text="Activation Key:" AssociatedControlID="tbActivationKey" /> <asp:TextBox id="tbActivationKey" runat="server" />
    <asp:ImageButton id="bApplyKeySubmit" runat="server" AlternateText="Submit" />
    <asp:ImageButton id="bApplyKeyCancel" runat="server" AlternateText="Cancel" />
  </asp:View>
</asp:MultiView>
