<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.SettingsWrapper" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="dnnwc" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="sys" Namespace="System.Web.UI" Assembly="System.Web" %>
<div class="mwSettings">
  <div><asp:CheckBox id="chkIsModerated" runat="server" Text="Moderated (workflow toolbar)" /></div>
  <div><asp:CheckBox id="chkIsCategoriesEnabled" runat="server" Text="Categories" /></div>
  <div><asp:CheckBox id="chkAllowFallBack" runat="server" Text="Shown in the other languages when not translated" /></div>
  <div><asp:CheckBox id="chkCanLinkContent" runat="server" Text="Related contents" /></div>
  <div><asp:CheckBox id="chkApplyTokenReplace" runat="server" Text="Replace tokens" /></div>
  <div><asp:CheckBox id="chkCanReactOnBlog" runat="server" AutoPostBack="true" Text="React on blog" /></div>
  <asp:Panel id="pnlBlogLocationInfo" runat="server">
    <div><sys:UserControl id="lblTabModuleBlog" runat="server" /><dnn:LabelControl id="plTabModuleBlog" runat="server" ControlName="ddlTabModuleBlog" />
      <asp:DropDownList id="ddlTabModuleBlog" runat="server" AutoPostBack="true" DataTextField="TabName" DataValueField="TabID" AppendDataBoundItems="true"><asp:ListItem Value="0" Text="" /></asp:DropDownList></div>
    <div><sys:UserControl id="lblModuleBlog" runat="server" /><dnn:LabelControl id="plModuleBlog" runat="server" ControlName="ddlModuleBlog" />
      <asp:DropDownList id="ddlModuleBlog" runat="server" DataTextField="ModuleTitle" DataValueField="ModuleID" AppendDataBoundItems="true"><asp:ListItem Value="0" Text="" /></asp:DropDownList></div>
    <div><sys:UserControl id="lblTabModuleViewBlog" runat="server" /><dnn:LabelControl id="plTabModuleViewBlog" runat="server" ControlName="ddlTabModuleViewBlog" />
      <asp:DropDownList id="ddlTabModuleViewBlog" runat="server" AutoPostBack="true" DataTextField="TabName" DataValueField="TabID" AppendDataBoundItems="true"><asp:ListItem Value="0" Text="" /></asp:DropDownList></div>
    <div><dnn:LabelControl id="lblModuleViewBlog" runat="server" ControlName="ddlModuleViewBlog" />
      <asp:DropDownList id="ddlModuleViewBlog" runat="server" DataTextField="ModuleTitle" DataValueField="ModuleID" AppendDataBoundItems="true"><asp:ListItem Value="0" Text="" /></asp:DropDownList></div>
  </asp:Panel>
  <asp:Label id="lblMessage" runat="server" CssClass="NormalRed" />
  <dnnwc:PropertyEditorControl id="ProviderSettings" runat="server" />
  <dnn:SectionHeadControl id="dshSpecific" runat="server" />
  <table id="tblSpecific" runat="server">
    <tr id="rowspecifichelp" runat="server">
      <td><asp:Image id="imgSpecificHelp" runat="server" Visible="false" /><asp:HyperLink id="lnkSpecificHelp" runat="server" /> <asp:Label id="lblSpecificSettingsHelp" runat="server" /></td>
    </tr>
    <tr><td><asp:Panel id="pnlSpecific" runat="server" /></td></tr>
  </table>
</div>
