<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.RssSettings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<dnn:SectionHeadControl id="dshRssSettings" runat="server" />
<table id="tblRSSSettings" runat="server">
  <tr><td>
    <dnn:SectionHeadControl id="dshChannelSettings" runat="server" />
  </td></tr>
</table>
<table id="tblChannelSettings" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbShowArticleNumber" runat="server" />
    <asp:TextBox id="txtShowArticleNumber" runat="server" />
    <asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="txtShowArticleNumber" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbChannelTitle" runat="server" />
    <asp:TextBox id="txtChannelTitle" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbChannelDescription" runat="server" />
    <asp:TextBox id="txtChannelDescription" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbChannelLink" runat="server" />
    <asp:TextBox id="txtChannelLink" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbChannelCopyright" runat="server" />
    <asp:TextBox id="txtChannelCopyright" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbChannelWebMaster" runat="server" />
    <asp:TextBox id="txtlbChannelWebMaster" runat="server" />
    <dnn:SectionHeadControl id="dshItemSettings" runat="server" />
    </div>
  </td></tr>
</table>
<table id="tblItemSettings" runat="server">
  <tr><td>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbItemTitle" runat="server" />
    <asp:TextBox id="txtItemTitle" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbItemDescription" runat="server" />
    <asp:TextBox id="txtItemDescription" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lbItemCreator" runat="server" />
    <asp:TextBox id="txtItemCreator" runat="server" />
    </div>
    <div class="dnnFormItem">
    <dnn:LabelControl id="lblPublishDate" runat="server" />
    <asp:TextBox id="txtPublishDate" runat="server" />
    </div>
  </td></tr>
</table>
