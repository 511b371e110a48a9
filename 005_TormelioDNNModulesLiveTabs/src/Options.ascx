<%@ Control Language="C#" AutoEventWireup="true" Inherits="Tormelio.DNN.Modules.LiveTabs.Options" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<div id="LiveTabsAdminWrapper">
  <ul>
    <li><a href="#LiveTabsOptionsLayout"><asp:Label id="lTabLayout" runat="server" Text="Layout" /></a></li>
    <li><a href="#LiveTabsOptionsBehavior"><asp:Label id="lTabBehavior" runat="server" Text="Behavior" /></a></li>
    <li><a href="#LiveTabsOptionsEffects"><asp:Label id="lTabEffects" runat="server" Text="Effects" /></a></li>
    <li><a href="#LiveTabsOptionsTheming"><asp:Label id="lTabTheming" runat="server" Text="Theming" /></a></li>
    <li><a href="#LiveTabsOptionsAnalytics"><asp:Label id="lTabAnalytics" runat="server" Text="Analytics" /></a></li>
  </ul>
  <div id="LiveTabsOptionsLayout">
    <div><dnn:LabelControl id="lWidth" runat="server" ControlName="cbSpecifyWidth" Suffix=":" />
      <asp:CheckBox id="cbSpecifyWidth" runat="server" AutoPostBack="true" OnCheckedChanged="cbSpecifyWidth_CheckedChanged" />
      <asp:TextBox id="tbWidth" runat="server" Visible="false" /> <asp:Label id="lWidthPixels" runat="server" Text="px" Visible="false" /></div>
    <div><dnn:LabelControl id="lHeight" runat="server" ControlName="cbSpecifyHeight" Suffix=":" />
      <asp:CheckBox id="cbSpecifyHeight" runat="server" AutoPostBack="true" OnCheckedChanged="cbSpecifyHeight_CheckedChanged" />
      <asp:TextBox id="tbHeight" runat="server" Visible="false" /> <asp:Label id="lHeightPixels" runat="server" Text="px" Visible="false" /></div>
  </div>
  <div id="LiveTabsOptionsBehavior">
    <div><dnn:LabelControl id="lSortable" runat="server" ControlName="cbSortable" Suffix=":" /> <asp:CheckBox id="cbSortable" runat="server" /></div>
    <div><dnn:LabelControl id="lSelectOnMouseover" runat="server" ControlName="cbSelectOnMouseover" Suffix=":" /> <asp:CheckBox id="cbSelectOnMouseover" runat="server" /></div>
    <div><dnn:LabelControl id="lTabsPersistence" runat="server" ControlName="cbTabsPersistence" Suffix=":" /> <asp:CheckBox id="cbTabsPersistence" runat="server" /></div>
    <div><dnn:LabelControl id="lRotateTabs" runat="server" ControlName="cbRotateTabs" Suffix=":" />
      <asp:CheckBox id="cbRotateTabs" runat="server" AutoPostBack="true" OnCheckedChanged="cbRotateTabs_CheckedChanged" /></div>
    <div><dnn:LabelControl id="lRotateTime" runat="server" ControlName="tbRotateTime" Suffix=":" />
      <asp:TextBox id="tbRotateTime" runat="server" /> <asp:Label id="lRotateMilliseconds" runat="server" Text="ms" /></div>
    <div><dnn:LabelControl id="lHideTabs" runat="server" ControlName="cbHideTabs" Suffix=":" />
      <asp:CheckBox id="cbHideTabs" runat="server" AutoPostBack="true" OnCheckedChanged="cbHideTabs_CheckedChanged" /></div>
    <div><dnn:LabelControl id="lHideSingleTab" runat="server" ControlName="cbHideSingleTab" Suffix=":" /> <asp:CheckBox id="cbHideSingleTab" runat="server" /></div>
  </div>
  <div id="LiveTabsOptionsEffects">
    <div><dnn:LabelControl id="lFxFade" runat="server" ControlName="cbFxFade" Suffix=":" /> <asp:CheckBox id="cbFxFade" runat="server" /></div>
    <div><dnn:LabelControl id="lFxSlide" runat="server" ControlName="cbFxSlide" Suffix=":" /> <asp:CheckBox id="cbFxSlide" runat="server" /></div>
    <div><dnn:LabelControl id="lFxCustom" runat="server" ControlName="cbFxCustom" Suffix=":" /> <asp:CheckBox id="cbFxCustom" runat="server" /></div>
  </div>
  <div id="LiveTabsOptionsTheming">
    <div><dnn:LabelControl id="lThemes" runat="server" ControlName="ddlThemes" Suffix=":" />
      <asp:DropDownList id="ddlThemes" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlThemes_SelectedIndexChanged" /></div>
    <div><dnn:LabelControl id="lSkins" runat="server" ControlName="ddlSkins" Suffix=":" />
      <asp:DropDownList id="ddlSkins" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlSkins_SelectedIndexChanged" /></div>
    <asp:Image id="imgSkin" runat="server" Visible="false" />
  </div>
  <div id="LiveTabsOptionsAnalytics">
    <div><dnn:LabelControl id="lTrackClicks" runat="server" ControlName="cbTrackClicks" Suffix=":" />
      <asp:CheckBox id="cbTrackClicks" runat="server" AutoPostBack="true" OnCheckedChanged="cbTrackClicks_CheckedChanged" /></div>
    <div><dnn:LabelControl id="lEventCategory" runat="server" ControlName="tbTrackCategory" Suffix=":" /> <asp:TextBox id="tbTrackCategory" runat="server" /></div>
    <div><dnn:LabelControl id="lEventAction" runat="server" ControlName="tbTrackAction" Suffix=":" /> <asp:TextBox id="tbTrackAction" runat="server" /></div>
    <div><dnn:LabelControl id="lEventLabel" runat="server" ControlName="tbTrackLabel" Suffix=":" /> <asp:TextBox id="tbTrackLabel" runat="server" /></div>
    <div><asp:RadioButton id="rbTrackingCodeExists" runat="server" GroupName="TrackingCode" Text="Tracking code is on the page" AutoPostBack="true" OnCheckedChanged="rbTrackingCodeExists_CheckedChanged" />
      <asp:RadioButton id="rbInsertTrackingCode" runat="server" GroupName="TrackingCode" Text="Insert tracking code" AutoPostBack="true" OnCheckedChanged="rbInsertTrackingCode_CheckedChanged" /></div>
    <div><dnn:LabelControl id="lTrackingCode" runat="server" ControlName="tbTrackingCode" Suffix=":" /> <asp:TextBox id="tbTrackingCode" runat="server" TextMode="MultiLine" /></div>
  </div>
</div>
<div>
  <asp:ImageButton id="ibUpdate" runat="server" ImageUrl="~/images/save.gif" AlternateText="Update" OnClick="ibUpdate_Click" />
  <asp:LinkButton id="bUpdate" runat="server" Text="Update" OnClick="bUpdate_Click" />
  <asp:ImageButton id="ibCanel" runat="server" ImageUrl="~/images/lt.gif" AlternateText="Cancel" OnClick="ibCanel_Click" />
  <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" OnClick="cmdCancel_Click" />
</div>
