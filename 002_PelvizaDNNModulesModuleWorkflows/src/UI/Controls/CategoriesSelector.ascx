<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.CategoriesSelector" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:Panel id="pnlListesCategories" runat="server" CssClass="mwCategories">
  <dnn:LabelControl id="lblCategories" runat="server" ControlName="lbCategories" />
  <asp:ListBox id="lbCategories" runat="server" Rows="6" />
  <asp:ImageButton id="btnAjouterCategorie" runat="server" ImageUrl="~/DesktopModules/Pelviza.ModuleWorkflows/images/add.svg" AlternateText="Add" />
  <asp:ImageButton id="btnSupprimerCategorie" runat="server" ImageUrl="~/DesktopModules/Pelviza.ModuleWorkflows/images/remove.svg" AlternateText="Remove" />
  <asp:ListBox id="lbCategoriesChoisies" runat="server" Rows="6" />
  <asp:LinkButton id="lnkSaveCategories" runat="server" CssClass="CommandButton" Text="Save categories" />
</asp:Panel>
<asp:Panel id="pnlLibellesCategories" runat="server" CssClass="mwCategories">
  <asp:Label id="lblLibCategories" runat="server" Text="Categories:" />
  <asp:Label id="lblLibellesCategories" runat="server" />
</asp:Panel>
