<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ApproveContents" %>
<%@ Register TagPrefix="mw" TagName="Moderation" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/Moderation.ascx" %>
<asp:Label id="lblNoContents" runat="server" CssClass="Normal" />
<asp:GridView id="grdContents" runat="server" AutoGenerateColumns="false" CssClass="Normal">
  <Columns>
    <asp:TemplateField>
      <ItemTemplate>
        <asp:CheckBox id="chkContent" runat="server" />
        <asp:HiddenField id="ctlModuleId" runat="server" />
        <asp:HiddenField id="ctlContentId" runat="server" />
      </ItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField HeaderText="Content">
      <ItemTemplate><asp:Literal id="ctlContent" runat="server" /></ItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:HyperLink id="cmdViewContent" runat="server" Text="View" /></ItemTemplate>
    </asp:TemplateField>
  </Columns>
</asp:GridView>
<mw:Moderation id="ctlModeration" runat="server" />
