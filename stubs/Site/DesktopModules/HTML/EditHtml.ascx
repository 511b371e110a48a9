<%-- Stand-in for DNN's HTML module's editor (code: stubs/DotNetNuke/Html.cs). --%>
<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.HTML.EditHtml" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<div><label for="<%= txtDesktopHTML.ClientID %>">Text</label></div>
<dnn:TextEditor id="txtDesktopHTML" runat="server" Columns="80" />
<div><label for="<%= txtDesktopSummary.ClientID %>">Summary</label></div>
<asp:TextBox id="txtDesktopSummary" runat="server" TextMode="MultiLine" Rows="3" Columns="80" />
<div>
  <asp:LinkButton id="cmdUpdate" runat="server" Text="Update" OnClick="cmdUpdate_Click" />
  <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" OnClick="cmdCancel_Click" CausesValidation="false" />
</div>
