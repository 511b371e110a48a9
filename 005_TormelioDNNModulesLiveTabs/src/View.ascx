<%@ Control Language="C#" AutoEventWireup="true" Inherits="Tormelio.DNN.Modules.LiveTabs.View" %>
<asp:GridView id="GridView1" runat="server" />
