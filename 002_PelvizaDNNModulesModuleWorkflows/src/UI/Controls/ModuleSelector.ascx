<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ModuleSelector" %>
<asp:RadioButtonList id="rblModuleType" runat="server" AutoPostBack="true" RepeatDirection="Horizontal" RepeatLayout="Flow" />
<asp:Panel id="pnlExisting" runat="server">
  <asp:DropDownList id="cboModules" runat="server" AutoPostBack="true" />
</asp:Panel>
<asp:Panel id="pnlNew" runat="server">
  <asp:Label id="lblTabs" runat="server" AssociatedControlID="cboTabs" Text="Page" /> <asp:DropDownList id="cboTabs" runat="server" />
  <asp:Label id="lblDesktopModules" runat="server" AssociatedControlID="cboDesktopModules" Text="Module" /> <asp:DropDownList id="cboDesktopModules" runat="server" />
  <asp:Label id="lblTitle" runat="server" AssociatedControlID="txtTitle" Text="Title" /> <asp:TextBox id="txtTitle" runat="server" />
</asp:Panel>
