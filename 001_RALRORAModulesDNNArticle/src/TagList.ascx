<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.TagList" %>
<asp:GridView id="gv" runat="server" AutoGenerateColumns="false" DataKeyNames="Itemid" CssClass="Normal">
  <Columns>
    <asp:TemplateField HeaderText="Tag">
      <ItemTemplate><%# Eval("Tag") %></ItemTemplate>
      <EditItemTemplate><asp:TextBox id="txt" runat="server" Text='<%# Eval("Tag") %>' /></EditItemTemplate>
    </asp:TemplateField>
    <asp:CommandField ShowEditButton="true" ShowDeleteButton="true" />
  </Columns>
</asp:GridView>
<asp:Label id="lbError" runat="server" CssClass="NormalRed" resourcekey="lbError" Visible="false" />
<div><asp:TextBox id="txtTag" runat="server" /> <asp:Button id="btAdd" runat="server" resourcekey="btAdd" Text="Add" /></div>
<asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" />
