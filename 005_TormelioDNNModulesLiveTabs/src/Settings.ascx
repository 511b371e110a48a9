<%@ Control Language="C#" AutoEventWireup="true" Inherits="Tormelio.DNN.Modules.LiveTabs.Settings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<div><dnn:LabelControl id="lUseDNNJquery" runat="server" ControlName="cbUseDNNJquery" Suffix=":" Visible="false" />
  <asp:CheckBox id="cbUseDNNJquery" runat="server" Visible="false" /></div>
<div><dnn:LabelControl id="lImportCSSTabs" runat="server" ControlName="cbImportCSSTabs" Suffix=":" Visible="false" />
  <asp:CheckBox id="cbImportCSSTabs" runat="server" Visible="false" AutoPostBack="true" OnCheckedChanged="cbImportCSSTabs_CheckedChanged" /></div>
<asp:Panel id="panImportCSSTabs" runat="server" Visible="false">
  <dnn:LabelControl id="lCSSTabsModule" runat="server" ControlName="ddlCSSTabs" Suffix=":" />
  <asp:DropDownList id="ddlCSSTabs" runat="server" />
  <asp:LinkButton id="bImportModule" runat="server" Text="Import" OnClick="bImportModule_Click" />
</asp:Panel>
