<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ReactOnBlog" %>
<asp:LinkButton id="lnkReactOnBlog" runat="server" CssClass="CommandButton" Text="React on my blog" />
