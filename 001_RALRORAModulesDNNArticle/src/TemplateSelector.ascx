<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.TemplateSelector" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:DropDownList id="cboType" runat="server" AutoPostBack="True">
  <asp:ListItem Value="2">Text</asp:ListItem>
  <asp:ListItem Value="1">File</asp:ListItem>
</asp:DropDownList>
<asp:DropDownList id="cboFiles" runat="server" />
<div id="myDIV" runat="server"><dnn:LabelControl id="lbTokens" runat="server" /><br />
<asp:TextBox id="txtTemplate" runat="server" TextMode="MultiLine" Columns="80" Rows="8" /></div>
