<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ImportTemplateEditor" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table>
  <tr><td><asp:Label id="lbTemplateList" runat="server" CssClass="SubHead" resourcekey="lbTemplateList" /></td>
    <td><asp:ListBox id="ListBox1" runat="server" Rows="8" AutoPostBack="True" /><br />
      <asp:LinkButton id="cmdEdit" runat="server" CssClass="CommandButton" resourcekey="cmdEdit" />
      <asp:LinkButton id="cmdAddNew" runat="server" CssClass="CommandButton" resourcekey="cmdAddNew" />
      <asp:LinkButton id="cmdClone" runat="server" CssClass="CommandButton" resourcekey="cmdClone" />
      <asp:LinkButton id="cmdDelete" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" /></td></tr>
</table>
<asp:Panel id="pnEdit" runat="server">
  <table id="tbEdit" runat="server">
    <tr><td><dnn:LabelControl id="lbTemplateFile" runat="server" ControlName="txtTemplateFile" /></td><td><asp:TextBox id="txtTemplateFile" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbKeyWordofImportFile" runat="server" ControlName="txtKeyWordofImportFile" /></td><td><asp:TextBox id="txtKeyWordofImportFile" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbRootName" runat="server" ControlName="txtRootName" /></td><td><asp:TextBox id="txtRootName" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbItemNodeName" runat="server" ControlName="txtItemNodeName" /></td><td><asp:TextBox id="txtItemNodeName" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbTitleField" runat="server" ControlName="txtTitleField" /></td><td><asp:TextBox id="txtTitleField" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbContentField" runat="server" ControlName="txtContentField" /></td><td><asp:TextBox id="txtContentField" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbSummaryField" runat="server" ControlName="txtSummaryField" /></td><td><asp:TextBox id="txtSummaryField" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbImageURLField" runat="server" ControlName="txtImageURLField" /></td><td><asp:TextBox id="txtImageURLField" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbPublishDateField" runat="server" ControlName="txtPublishDateField" /></td><td><asp:TextBox id="txtPublishDateField" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbExpireDateField" runat="server" ControlName="txtExpireDateField" /></td><td><asp:TextBox id="txtExpireDateField" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbRelatedURLField" runat="server" ControlName="txtRelatedURLField" /></td><td><asp:TextBox id="txtRelatedURLField" runat="server" Columns="40" /></td></tr>
    <tr><td><dnn:LabelControl id="lbCreatedByUser" runat="server" ControlName="txtCreatedByUser" /></td><td><asp:TextBox id="txtCreatedByUser" runat="server" Columns="40" /></td></tr>
  </table>
  <asp:LinkButton id="cmdUpdate" runat="server" CssClass="CommandButton" resourcekey="cmdUpdate" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="False" />
</asp:Panel>
