<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ViewRelatedContent" %>
<asp:LinkButton id="cmdRelatedContent" runat="server" CssClass="CommandButton" Text="Related contents" />
<asp:Panel id="pnlLibellesRelatedContent" runat="server" CssClass="mwRelated">
  <asp:Label id="lblLibRelatedContent" runat="server" Text="Related contents:" />
  <asp:Repeater id="repLibRelatedContent" runat="server">
    <HeaderTemplate><ul></HeaderTemplate>
    <ItemTemplate><li><a href="<%# Eval("Lien") %>"><%# Eval("Titre") %></a></li></ItemTemplate>
    <FooterTemplate></ul></FooterTemplate>
  </asp:Repeater>
</asp:Panel>
