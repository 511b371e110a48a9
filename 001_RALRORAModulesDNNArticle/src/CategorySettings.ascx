<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.CategorySettings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbPortal" runat="server" />
<asp:DropDownList id="cboPortals" runat="server" AutoPostBack="True" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbModules" runat="server" />
<asp:DropDownList id="cboModules" runat="server" AutoPostBack="True" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lblCategory" runat="server" />
<asp:DropDownList id="cboCategory" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbArticleList" runat="server" />
<asp:DropDownList id="cboArticleList" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbTabs" runat="server" />
<asp:DropDownList id="cboTabs" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbExpandNode" runat="server" />
<asp:CheckBox id="chkExpandNode" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbDisplayArticle" runat="server" />
<asp:CheckBox id="chkDisplayArticle" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbShowLines" runat="server" />
<asp:CheckBox id="chkShowLines" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbIndent" runat="server" />
<asp:TextBox id="txtIndent" runat="server" />
<asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="txtIndent" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbEnableIMC" runat="server" />
<asp:CheckBox id="chkEnableIMC" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbEnableCategoryLink" runat="server" />
<asp:CheckBox id="chkEnableCategoryLink" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbShowCategoryImage" runat="server" />
<asp:CheckBox id="chkShowCategoryImage" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbTreeNodeImage" runat="server" />
<dnn:UrlControl id="ctlTreeNodeImage" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbCollapseImageURL" runat="server" />
<dnn:UrlControl id="ctlCollapseImageURL" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbExpandImageURL" runat="server" />
<dnn:UrlControl id="ctlExpandImageURL" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbArticleImageURL" runat="server" />
<dnn:UrlControl id="ctlArticleImageURL" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbArticleTitleLength" runat="server" />
<asp:TextBox id="txtArtitleTitleLength" runat="server" />
<asp:RangeValidator id="RangeValidator2" runat="server" ControlToValidate="txtArtitleTitleLength" Display="Dynamic" ErrorMessage="*" Type="Integer" MinimumValue="0" MaximumValue="2147483647" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbSelectedNodeStyle" runat="server" />
<asp:TextBox id="txtSelectedNodeStyle" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbNodeStyle" runat="server" />
<asp:TextBox id="txtNodeStyle" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lblShowMeToAdminOnly" runat="server" />
<asp:CheckBox id="chkShowMeToAdminOnly" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbCategoryNodeTemplate" runat="server" />
<asp:TextBox id="txtCategoryNodeTemplate" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbShowAllCategory" runat="server" />
<asp:CheckBox id="chkShowAllCategory" runat="server" />
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbCategoryViewOrder" runat="server" />
<asp:DropDownList id="cboCategoryViewField" runat="server"><asp:ListItem Value="ViewOrder">View order</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="CreatedDate">Created date</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboCategoryOrder" runat="server"><asp:ListItem Value="ASC">Ascending</asp:ListItem><asp:ListItem Value="DESC">Descending</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbOrderField" runat="server" />
<asp:DropDownList id="cboOrderField" runat="server"><asp:ListItem Value="PublishDate">Publish date</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="ViewOrder">View order</asp:ListItem><asp:ListItem Value="CreatedDate">Created date</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboOrder" runat="server"><asp:ListItem Value="DESC">Descending</asp:ListItem><asp:ListItem Value="ASC">Ascending</asp:ListItem></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
<dnn:LabelControl id="lbPopularonDemand" runat="server" />
<asp:CheckBox id="chkPopularonDemand" runat="server" />
    </div>
