<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.CategoryLanguageEdit" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table class="DNNArticleCategoryLanguage">
  <tr><td><dnn:LabelControl id="plLanguage" runat="server" ControlName="cboLanguage" ResourceKey="plLanguage" /></td><td><asp:DropDownList id="cboLanguage" runat="server" /></td></tr>
  <tr><td><dnn:LabelControl id="plTitle" runat="server" ControlName="txtTitle" ResourceKey="plTitle" /></td>
    <td><asp:TextBox id="txtTitle" runat="server" Columns="50" />
      <asp:RequiredFieldValidator id="valTitle" runat="server" ControlToValidate="txtTitle" Display="Dynamic" CssClass="NormalRed" ErrorMessage="Title is required" resourcekey="valTitle" /></td></tr>
  <tr><td><dnn:LabelControl id="plDescription" runat="server" ControlName="txtDescription" ResourceKey="plDescription" /></td><td><asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" Columns="50" Rows="5" /></td></tr>
</table>
<asp:Label id="lbErr" runat="server" CssClass="NormalRed" />
<div>
  <asp:LinkButton id="cmdUpdate" runat="server" CssClass="CommandButton" resourcekey="cmdUpdate" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="false" />
  <asp:LinkButton id="cmdDelete" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" CausesValidation="false" Visible="false" />
</div>
