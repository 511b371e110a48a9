<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlArticleSource" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<dnn:SectionHeadControl id="dshSource" runat="server" />
<table id="tblSource" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbPortal" runat="server" />
    <asp:DropDownList id="cboPortals" runat="server" AutoPostBack="True" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbMultiModules" runat="server" />
    <asp:CheckBox id="chkMultiModules" runat="server" AutoPostBack="True" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbModule" runat="server" />
    <asp:DropDownList id="cboModule" runat="server" AutoPostBack="True" />
    <asp:CheckBoxList id="chkModules" runat="server" />
    </div>
  </td></tr>
  <tr id="trOrCategory" runat="server"><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblOrCategory" runat="server" />
    <div id="divCategories" runat="server"></div>
    <asp:CheckBoxList id="chkCategories" runat="server" />
    </div>
  </td></tr>
  <tr id="trAndCategory" runat="server"><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblAndCategory" runat="server" />
    <div id="div1" runat="server"></div>
    <asp:CheckBoxList id="chkAndCategory" runat="server" />
    </div>
  </td></tr>
  <tr id="trExcludeCategory" runat="server"><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbExcludeCategory" runat="server" />
    <div id="div2" runat="server"></div>
    <asp:CheckBoxList id="chkExcludeCategory" runat="server" />
    </div>
  </td></tr>
</table>
