<%@ Control Language="C#" AutoEventWireup="true" Inherits="Tormelio.DNN.Modules.LiveTabs.Edit" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<div class="LiveTabsEdit">
  <div><dnn:LabelControl id="lLocalePreview" runat="server" ControlName="ddlLocalePreview" Suffix=":" />
    <asp:DropDownList id="ddlLocalePreview" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlLocalePreview_SelectedIndexChanged" /></div>
  <div><dnn:LabelControl id="lTabs" runat="server" ControlName="lbTabs" Suffix=":" />
    <asp:ListBox id="lbTabs" runat="server" Rows="8" AutoPostBack="true" OnSelectedIndexChanged="lbTabs_SelectedIndexChanged" />
    <asp:ImageButton id="ibTabUp" runat="server" ImageUrl="~/images/up.gif" AlternateText="Move Up" OnClick="bTabUp_Click" />
    <asp:ImageButton id="ibCopyTab" runat="server" ImageUrl="~/images/copy.gif" AlternateText="Copy Tab" OnClick="ibCopyTab_Click" />
    <asp:ImageButton id="ibDeleteTab" runat="server" ImageUrl="~/images/delete.gif" AlternateText="Delete Tab" OnClick="bDeleteTab_Click" />
    <asp:ImageButton id="ibTabDown" runat="server" ImageUrl="~/images/dn.gif" AlternateText="Move Down" OnClick="bTabDown_Click" /></div>
  <div><dnn:LabelControl id="lNewTab" runat="server" ControlName="tbNewTabName" Suffix=":" />
    <asp:TextBox id="tbNewTabName" runat="server" />
    <asp:ImageButton id="ibCreateTab" runat="server" ImageUrl="~/images/add.gif" AlternateText="Create Tab" OnClick="ibCreateTab_Click" />
    <asp:LinkButton id="bCreateTab" runat="server" Text="Create Tab" OnClick="bCreateTab_Click" /></div>
  <asp:Panel id="panTab" runat="server" Visible="false">
    <div id="LiveTabsAdminWrapper">
      <ul>
        <li><a href="#LiveTabsAdminSettings"><asp:Label id="lTabSettings" runat="server" Text="Settings" /></a></li>
        <li><a href="#LiveTabsAdminContent"><asp:Label id="lTabContent" runat="server" Text="Content" /></a></li>
        <li><a href="#LiveTabsAdminModules"><asp:Label id="lTabModules" runat="server" Text="Modules" /></a></li>
        <li><a href="#LiveTabsAdminPermissions"><asp:Label id="lTabPermissions" runat="server" Text="Permissions" /></a></li>
        <li><a href="#LiveTabsAdminSearch"><asp:Label id="lTabSearch" runat="server" Text="Search" /></a></li>
        <li><a href="#LiveTabsAdminIntegration"><asp:Label id="lTabIntegration" runat="server" Text="Integration" /></a></li>
      </ul>
      <div id="LiveTabsAdminSettings">
        <div><dnn:LabelControl id="lTabName" runat="server" ControlName="tbTabName" Suffix=":" /> <asp:TextBox id="tbTabName" runat="server" /></div>
        <div><dnn:LabelControl id="lTabHeader" runat="server" ControlName="cbShowTabHeader" Suffix=":" />
          <asp:CheckBox id="cbShowTabHeader" runat="server" AutoPostBack="true" OnCheckedChanged="cbShowTabHeader_CheckedChanged" />
          <dnn:TextEditor id="tbTabHeader" runat="server" /></div>
        <div><dnn:LabelControl id="lLocale" runat="server" ControlName="ddlLocales" Suffix=":" /> <asp:DropDownList id="ddlLocales" runat="server" /></div>
        <div><dnn:LabelControl id="lLoadOnDemand" runat="server" ControlName="cbLoadOnDemand" Suffix=":" /> <asp:CheckBox id="cbLoadOnDemand" runat="server" /></div>
        <div><dnn:LabelControl id="lCustomizeBreakline" runat="server" ControlName="cbCustomizeBreakline" Suffix=":" />
          <asp:CheckBox id="cbCustomizeBreakline" runat="server" AutoPostBack="true" OnCheckedChanged="cbCustomizeBreakline_CheckedChanged" />
          <asp:TextBox id="tbBreakline" runat="server" /></div>
      </div>
      <div id="LiveTabsAdminContent">
        <div><dnn:LabelControl id="lShowContent" runat="server" ControlName="cbShowTextHtml" Suffix=":" />
          <asp:CheckBox id="cbShowTextHtml" runat="server" AutoPostBack="true" OnCheckedChanged="cbShowTextHtml_CheckedChanged" /></div>
        <div><dnn:LabelControl id="lWrapModules" runat="server" ControlName="cbWrapModules" Suffix=":" /> <asp:CheckBox id="cbWrapModules" runat="server" /></div>
        <asp:Panel id="panShowTextHtml" runat="server"><dnn:TextEditor id="tbContent" runat="server" /></asp:Panel>
      </div>
      <div id="LiveTabsAdminModules">
        <div><dnn:LabelControl id="lPages" runat="server" ControlName="ddlPages" Suffix=":" />
          <asp:DropDownList id="ddlPages" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlPages_SelectedIndexChanged" /></div>
        <div><dnn:LabelControl id="lModules" runat="server" ControlName="ddlModules" Suffix=":" /> <asp:DropDownList id="ddlModules" runat="server" />
          <asp:ImageButton id="ibAddModule" runat="server" ImageUrl="~/images/add.gif" AlternateText="Add Module" OnClick="ibAddModule_Click" />
          <asp:LinkButton id="bAddModule" runat="server" Text="Add Module" OnClick="bAddModule_Click" /></div>
        <div><dnn:LabelControl id="lSelectedModules" runat="server" ControlName="lbModules" Suffix=":" />
          <asp:ListBox id="lbModules" runat="server" Rows="5" AutoPostBack="true" OnSelectedIndexChanged="lbModules_SelectedIndexChanged" />
          <asp:ImageButton id="ibModuleUp" runat="server" ImageUrl="~/images/up.gif" AlternateText="Move Up" OnClick="bModuleUp_Click" />
          <asp:ImageButton id="ibRemoveModule" runat="server" ImageUrl="~/images/delete.gif" AlternateText="Remove Module" OnClick="bRemoveModule_Click" />
          <asp:ImageButton id="ibModuleDown" runat="server" ImageUrl="~/images/dn.gif" AlternateText="Move Down" OnClick="bModuleDown_Click" /></div>
        <div><dnn:LabelControl id="lTagName" runat="server" ControlName="tbTagName" Suffix=":" /> <asp:TextBox id="tbTagName" runat="server" />
          <asp:ImageButton id="ibUpdateTagName" runat="server" ImageUrl="~/images/save.gif" AlternateText="Update Tag Name" OnClick="ibUpdateTagName_Click" />
          <asp:LinkButton id="bUpdateTagName" runat="server" Text="Update Tag Name" OnClick="bUpdateTagName_Click" /></div>
      </div>
      <div id="LiveTabsAdminPermissions">
        <dnn:LabelControl id="lPermissions" runat="server" ControlName="cblPermissions" Suffix=":" />
        <asp:CheckBoxList id="cblPermissions" runat="server" />
      </div>
      <div id="LiveTabsAdminSearch">
        <div><dnn:LabelControl id="lSearchable" runat="server" ControlName="cbSearchable" Suffix=":" /> <asp:CheckBox id="cbSearchable" runat="server" /></div>
        <div><dnn:LabelControl id="lSearchSummary" runat="server" ControlName="tbSearchSummary" Suffix=":" /> <asp:TextBox id="tbSearchSummary" runat="server" TextMode="MultiLine" /></div>
      </div>
      <div id="LiveTabsAdminIntegration">
        <div><dnn:LabelControl id="lTabLink" runat="server" ControlName="tbTabLink" Suffix=":" /> <asp:TextBox id="tbTabLink" runat="server" ReadOnly="true" /></div>
        <div><dnn:LabelControl id="lTabLinkHtmlCode" runat="server" ControlName="tbTabLinkHtmlCode" Suffix=":" /> <asp:TextBox id="tbTabLinkHtmlCode" runat="server" ReadOnly="true" /></div>
        <div><dnn:LabelControl id="lJavascriptLink" runat="server" ControlName="tbJavascriptLink" Suffix=":" /> <asp:TextBox id="tbJavascriptLink" runat="server" ReadOnly="true" /></div>
      </div>
    </div>
    <div>
      <asp:ImageButton id="ibUpdate" runat="server" ImageUrl="~/images/save.gif" AlternateText="Update" OnClick="ibUpdate_Click" />
      <asp:LinkButton id="bUpdate" runat="server" Text="Update" OnClick="cmdUpdate_Click" />
    </div>
  </asp:Panel>
  <div>
    <asp:ImageButton id="ibCanel" runat="server" ImageUrl="~/images/lt.gif" AlternateText="Cancel" OnClick="ibCanel_Click" />
    <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" OnClick="cmdCancel_Click" />
  </div>
</div>
