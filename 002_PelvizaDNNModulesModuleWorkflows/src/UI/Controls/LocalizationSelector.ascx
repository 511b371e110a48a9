<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.LocalizationSelector" %>
<asp:RadioButtonList id="rblLocalizationMode" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" />
<asp:DropDownList id="cboLocales" runat="server" />
