<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.Moderation" %>
<div class="mwModeration">
  <asp:Panel id="pnlComment" runat="server">
    <asp:Label id="lblComment" runat="server" AssociatedControlID="txtComment" Text="Comment" />
    <asp:TextBox id="txtComment" runat="server" TextMode="MultiLine" Rows="2" Columns="50" />
  </asp:Panel>
  <asp:RadioButtonList id="rblVersion" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" />
  <asp:DropDownList id="cboLocales" runat="server" />
  <asp:LinkButton id="cmdChange" runat="server" CssClass="CommandButton" />
  <asp:LinkButton id="cmdLocalize" runat="server" CssClass="CommandButton" />
  <asp:LinkButton id="cmdSubmit" runat="server" CssClass="CommandButton" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" />
  <asp:LinkButton id="cmdApprove" runat="server" CssClass="CommandButton" />
  <asp:LinkButton id="cmdReject" runat="server" CssClass="CommandButton" />
</div>
