<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ExtraFieldList" %>
<asp:DataList id="lst" runat="server" CssClass="Normal">
  <HeaderTemplate><asp:Label id="lbHeadTitle" runat="server" CssClass="SubHead" resourcekey="FieldTitle" /></HeaderTemplate>
  <ItemTemplate><a href='<%# EditUrl("ItemId", Eval("ItemID").ToString(), "ExtraFieldEdit") %>'><img src='<%# ResolveUrl("~/images/edit.gif") %>' alt="Edit" /></a>
    <%# Eval("Title") %> [<%# Eval("Tag") %>] <%# Eval("Type") %></ItemTemplate>
</asp:DataList>
<div>
  <asp:LinkButton id="cmdAdd" runat="server" CssClass="CommandButton" resourcekey="cmdAdd" />
  <asp:LinkButton id="cmdReturn" runat="server" CssClass="CommandButton" resourcekey="cmdReturn" />
</div>
