<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlAttachedFile" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:Label id="lbSaveArticle" runat="server" CssClass="Normal" />
<table id="tbFiles" runat="server" class="DNNArticleFiles">
  <tr><td colspan="2"><asp:Label id="lbFile" runat="server" CssClass="SubHead" />
    <asp:DataList id="lstFile" runat="server">
      <ItemTemplate>
        <a href='<%# GetFileURL((string)Eval("URL")) %>'><%# Eval("Title") %></a>
        <asp:LinkButton id="cmdEditFile" runat="server" CommandName="Edit" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="Edit" />
        <asp:LinkButton id="cmdRemoveFile" runat="server" CommandName="Remove" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="Remove" />
        <asp:LinkButton id="cmdDeleteFile" runat="server" CommandName="Delete" CommandArgument='<%# Eval("ItemId") %>' CausesValidation="false" Text="Delete" />
      </ItemTemplate>
    </asp:DataList></td></tr>
  <tr><td><dnn:LabelControl id="lblFileURL" runat="server" /></td>
    <td><input type="file" id="FileCtl" runat="server" /><dnn:UrlControl id="ctlFile" runat="server" /><asp:Label id="lbURL" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="lblTitle" runat="server" /></td>
    <td><asp:TextBox id="txtTitle" runat="server" ValidationGroup="AttachedFile" /><asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtTitle" Display="Dynamic" ErrorMessage="*" CssClass="NormalRed" ValidationGroup="AttachedFile" /></td></tr>
  <tr><td><dnn:LabelControl id="lbViewOrder" runat="server" /></td>
    <td><asp:TextBox id="txtViewOrder" runat="server" Columns="5" ValidationGroup="AttachedFile" /><asp:CompareValidator id="CompareValidator1" runat="server" ControlToValidate="txtViewOrder" Display="Dynamic" ErrorMessage="*" Operator="DataTypeCheck" Type="Integer" ValidationGroup="AttachedFile" /></td></tr>
  <tr><td><dnn:LabelControl id="lbViewFileRoles" runat="server" /></td><td><asp:CheckBoxList id="chkViewRoles" runat="server" RepeatColumns="4" RepeatDirection="Horizontal" /></td></tr>
  <tr><td colspan="2">
    <asp:LinkButton id="cmdUpdate" runat="server" CssClass="CommandButton" ValidationGroup="AttachedFile" />
    <asp:LinkButton id="cmdAdd" runat="server" CssClass="CommandButton" ValidationGroup="AttachedFile" />
    <asp:LinkButton id="cmdReset" runat="server" CssClass="CommandButton" CausesValidation="false" /></td></tr>
</table>
