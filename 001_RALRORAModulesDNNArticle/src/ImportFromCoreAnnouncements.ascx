<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ImportFromCoreAnnouncements" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table>
  <tr><td><dnn:LabelControl id="plTemplate" runat="server" ControlName="cboTemplate" /></td>
    <td><asp:DropDownList id="cboTemplate" runat="server" AutoPostBack="True" /></td></tr>
  <tr><td><dnn:LabelControl id="plFolder" runat="server" ControlName="cboFolders" /></td>
    <td><asp:DropDownList id="cboFolders" runat="server" AutoPostBack="True" /></td></tr>
  <tr><td><dnn:LabelControl id="plFile" runat="server" ControlName="cboFiles" /></td>
    <td><asp:DropDownList id="cboFiles" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="plCatalog" runat="server" ControlName="cboCatalog" /></td>
    <td><asp:DropDownList id="cboCatalog" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="plApproved" runat="server" ControlName="chkApproved" /></td>
    <td><asp:CheckBox id="chkApproved" runat="server" Checked="True" /></td></tr>
</table>
<asp:LinkButton id="cmdImport" runat="server" CssClass="CommandButton" resourcekey="cmdImport" />
<asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="False" />
