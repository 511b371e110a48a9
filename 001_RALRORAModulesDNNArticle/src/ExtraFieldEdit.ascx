<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ExtraFieldEdit" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<table class="DNNArticleExtraField">
  <tr><td><dnn:LabelControl id="plType" runat="server" ControlName="cboType" /></td>
    <td><asp:DropDownList id="cboType" runat="server" AutoPostBack="true">
        <asp:ListItem Value="Integer">Integer</asp:ListItem>
        <asp:ListItem Value="Decimal">Decimal</asp:ListItem>
        <asp:ListItem Value="DropDownList">DropDownList</asp:ListItem>
        <asp:ListItem Value="TextBox">TextBox</asp:ListItem>
        <asp:ListItem Value="HTML">HTML</asp:ListItem>
      </asp:DropDownList></td></tr>
</table>
<asp:Panel id="PanelNumber" runat="server">
<table>
  <tr><td><dnn:LabelControl id="plTag" runat="server" ControlName="txtTag" /></td>
    <td><asp:TextBox id="txtTag" runat="server" /><asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtTag" Display="Dynamic" CssClass="NormalRed" ErrorMessage="*" /></td></tr>
  <tr><td><dnn:LabelControl id="plTitle" runat="server" ControlName="txtTitle" /></td>
    <td><asp:TextBox id="txtTitle" runat="server" Columns="40" /><asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtTitle" Display="Dynamic" CssClass="NormalRed" ErrorMessage="*" /></td></tr>
  <tr><td><dnn:LabelControl id="plHelpText" runat="server" ControlName="txtHelpText" /></td><td><asp:TextBox id="txtHelpText" runat="server" Columns="40" /></td></tr>
  <tr><td><dnn:LabelControl id="plDefaultValue" runat="server" ControlName="txtDefaultValue" /></td>
    <td><asp:TextBox id="txtDefaultValue" runat="server" />
      <asp:CompareValidator id="cpIntegerDefault" runat="server" ControlToValidate="txtDefaultValue" Operator="DataTypeCheck" Type="Integer" Display="Dynamic" CssClass="NormalRed" ErrorMessage="An integer" resourcekey="valInteger" />
      <asp:CompareValidator id="cpDecimalDefault" runat="server" ControlToValidate="txtDefaultValue" Operator="DataTypeCheck" Type="Double" Display="Dynamic" CssClass="NormalRed" ErrorMessage="A number" resourcekey="valDecimal" /></td></tr>
  <tr><td><dnn:LabelControl id="plMaxValue" runat="server" ControlName="txtMaxValue" /></td>
    <td><asp:TextBox id="txtMaxValue" runat="server" />
      <asp:CompareValidator id="cpIntegermax" runat="server" ControlToValidate="txtMaxValue" Operator="DataTypeCheck" Type="Integer" Display="Dynamic" CssClass="NormalRed" ErrorMessage="An integer" resourcekey="valInteger" />
      <asp:CompareValidator id="cpDecimalMax" runat="server" ControlToValidate="txtMaxValue" Operator="DataTypeCheck" Type="Double" Display="Dynamic" CssClass="NormalRed" ErrorMessage="A number" resourcekey="valDecimal" /></td></tr>
  <tr><td><dnn:LabelControl id="plMinValue" runat="server" ControlName="txtMinValue" /></td>
    <td><asp:TextBox id="txtMinValue" runat="server" />
      <asp:CompareValidator id="cpIntegerMin" runat="server" ControlToValidate="txtMinValue" Operator="DataTypeCheck" Type="Integer" Display="Dynamic" CssClass="NormalRed" ErrorMessage="An integer" resourcekey="valInteger" />
      <asp:CompareValidator id="cpDecimalMin" runat="server" ControlToValidate="txtMinValue" Operator="DataTypeCheck" Type="Double" Display="Dynamic" CssClass="NormalRed" ErrorMessage="A number" resourcekey="valDecimal" /></td></tr>
</table>
</asp:Panel>
<asp:Panel id="panelSelector" runat="server">
<table>
  <tr><td><dnn:LabelControl id="plSelectorTag" runat="server" ControlName="txtSelectorTag" /></td>
    <td><asp:TextBox id="txtSelectorTag" runat="server" /><asp:RequiredFieldValidator id="Requiredfieldvalidator6" runat="server" ControlToValidate="txtSelectorTag" Display="Dynamic" CssClass="NormalRed" ErrorMessage="*" /></td></tr>
  <tr><td><dnn:LabelControl id="plSelectorTitle" runat="server" ControlName="txtSelectorTitle" /></td>
    <td><asp:TextBox id="txtSelectorTitle" runat="server" Columns="40" /><asp:RequiredFieldValidator id="Requiredfieldvalidator7" runat="server" ControlToValidate="txtSelectorTitle" Display="Dynamic" CssClass="NormalRed" ErrorMessage="*" /></td></tr>
  <tr><td><dnn:LabelControl id="plSelectorHelpText" runat="server" ControlName="txtSelectorHelpText" /></td><td><asp:TextBox id="txtSelectorHelpText" runat="server" Columns="40" /></td></tr>
  <tr><td><dnn:LabelControl id="plSelectorValue" runat="server" ControlName="txtSelectorValue" /></td>
    <td><asp:TextBox id="txtSelectorValue" runat="server" TextMode="MultiLine" Columns="40" Rows="4" /><asp:RequiredFieldValidator id="Requiredfieldvalidator8" runat="server" ControlToValidate="txtSelectorValue" Display="Dynamic" CssClass="NormalRed" ErrorMessage="*" /></td></tr>
</table>
</asp:Panel>
<asp:Panel id="panelTextBox" runat="server">
<table>
  <tr><td><dnn:LabelControl id="plTextBoxTag" runat="server" ControlName="txtTextBoxTag" /></td>
    <td><asp:TextBox id="txtTextBoxTag" runat="server" /><asp:RequiredFieldValidator id="RequiredFieldValidator10" runat="server" ControlToValidate="txtTextBoxTag" Display="Dynamic" CssClass="NormalRed" ErrorMessage="*" /></td></tr>
  <tr><td><dnn:LabelControl id="lbTextBoxTitle" runat="server" ControlName="txtTextBoxTitle" /></td>
    <td><asp:TextBox id="txtTextBoxTitle" runat="server" Columns="40" /><asp:RequiredFieldValidator id="Requiredfieldvalidator9" runat="server" ControlToValidate="txtTextBoxTitle" Display="Dynamic" CssClass="NormalRed" ErrorMessage="*" /></td></tr>
  <tr><td><dnn:LabelControl id="lbTextBoxHelp" runat="server" ControlName="txtTextBoxHelp" /></td><td><asp:TextBox id="txtTextBoxHelp" runat="server" Columns="40" /></td></tr>
  <tr><td><dnn:LabelControl id="lbTextBoxLength" runat="server" ControlName="txtTextBoxLength" /></td>
    <td><asp:TextBox id="txtTextBoxLength" runat="server" Columns="5" /><asp:CompareValidator id="Comparevalidator1" runat="server" ControlToValidate="txtTextBoxLength" Operator="DataTypeCheck" Type="Integer" Display="Dynamic" CssClass="NormalRed" ErrorMessage="An integer" resourcekey="valInteger" /></td></tr>
  <tr><td><dnn:LabelControl id="lbTextBoxHeight" runat="server" ControlName="txtTextBoxHeight" /></td>
    <td><asp:TextBox id="txtTextBoxHeight" runat="server" Columns="5" /><asp:CompareValidator id="Comparevalidator2" runat="server" ControlToValidate="txtTextBoxHeight" Operator="DataTypeCheck" Type="Integer" Display="Dynamic" CssClass="NormalRed" ErrorMessage="An integer" resourcekey="valInteger" /></td></tr>
  <tr><td><dnn:LabelControl id="lbIsMultiLine" runat="server" ControlName="chkIsMultiLine" /></td><td><asp:CheckBox id="chkIsMultiLine" runat="server" /></td></tr>
</table>
</asp:Panel>
<table>
  <tr><td><dnn:LabelControl id="plViewOrder" runat="server" ControlName="txtViewOrder" /></td>
    <td><asp:TextBox id="txtViewOrder" runat="server" Columns="5" /><asp:CompareValidator id="valViewOrder" runat="server" ControlToValidate="txtViewOrder" Operator="DataTypeCheck" Type="Integer" Display="Dynamic" CssClass="NormalRed" ErrorMessage="An integer" resourcekey="valInteger" /></td></tr>
  <tr><td><dnn:LabelControl id="lbIsRequire" runat="server" ControlName="chkIsRequire" /></td><td><asp:CheckBox id="chkIsRequire" runat="server" /></td></tr>
</table>
<asp:Label id="lbError" runat="server" CssClass="NormalRed" />
<div>
  <asp:LinkButton id="cmdUpdate" runat="server" CssClass="CommandButton" resourcekey="cmdUpdate" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="false" />
  <asp:LinkButton id="cmdDelete" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" CausesValidation="false" Visible="false" />
</div>
