<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.MiveVioStatsFol" %>
<div id="divMiveVio" runat="server" class="Normal">
<asp:Label id="lblFolderViews" runat="server" CssClass="Head" Text="Folder Views" />
<asp:Label id="lblFilterOptions" runat="server" CssClass="SubHead" Text="Filter Options" />
<table class="Normal">
  <tr><td colspan="2"><asp:Label id="lblFolder" runat="server" Text="All folders" /></td></tr>
  <tr><td><asp:Label id="lblUser" runat="server" Text="User" /></td>
    <td><asp:TextBox id="txtUser" runat="server" /> <a id="cmdUser" runat="server"><img id="imgUser" runat="server" /></a>
      <asp:CustomValidator id="valUser" runat="server" ControlToValidate="txtUser" OnServerValidate="ValidateDataUser" ErrorMessage="There is no user of this name." Display="Dynamic" EnableClientScript="false" CssClass="NormalRed" /></td></tr>
  <tr><td><asp:Label id="lblDateStart" runat="server" Text="Start Date" /></td>
    <td><asp:TextBox id="txtDateStart" runat="server" /> <a id="cmdDateStart" runat="server"><img id="imgDateStart" runat="server" /></a>
      <asp:CompareValidator id="valDateStartDataType" runat="server" ControlToValidate="txtDateStart" Operator="DataTypeCheck" Type="Date" ErrorMessage="The start date is not a valid date." Display="Dynamic" EnableClientScript="false" CssClass="NormalRed" />
      <asp:CompareValidator id="valDateStartCompare" runat="server" ControlToValidate="txtDateStart" ControlToCompare="txtDateEnd" Operator="LessThanEqual" Type="Date" ErrorMessage="The start date is after the end date." Display="Dynamic" EnableClientScript="false" CssClass="NormalRed" /></td></tr>
  <tr><td><asp:Label id="lblDateEnd" runat="server" Text="End Date" /></td>
    <td><asp:TextBox id="txtDateEnd" runat="server" /> <a id="cmdDateEnd" runat="server"><img id="imgDateEnd" runat="server" /></a>
      <asp:CompareValidator id="valDateEndDataType" runat="server" ControlToValidate="txtDateEnd" Operator="DataTypeCheck" Type="Date" ErrorMessage="The end date is not a valid date." Display="Dynamic" EnableClientScript="false" CssClass="NormalRed" />
      <asp:CompareValidator id="valDateEndCompare" runat="server" ControlToValidate="txtDateEnd" ControlToCompare="txtDateStart" Operator="GreaterThanEqual" Type="Date" ErrorMessage="The end date is before the start date." Display="Dynamic" EnableClientScript="false" CssClass="NormalRed" /></td></tr>
</table>
<asp:LinkButton id="cmdViewStatistics" runat="server" CssClass="CommandButton" Text="View Statistics" />
<asp:Label id="lblMessage" runat="server" CssClass="NormalRed" />
<table id="tbNav1" runat="server" class="Normal"><tr>
  <td><asp:ImageButton id="imgFirstTop" runat="server" CommandName="Page" CommandArgument="F" /> <asp:ImageButton id="imgPreviousTop" runat="server" CommandName="Page" CommandArgument="P" /></td>
  <td><asp:DropDownList id="cboJumpToPageTop" runat="server" AutoPostBack="true" /></td>
  <td><asp:ImageButton id="imgNextTop" runat="server" CommandName="Page" CommandArgument="N" /> <asp:ImageButton id="imgLastTop" runat="server" CommandName="Page" CommandArgument="L" /></td>
</tr></table>
<asp:DataGrid id="dgDocument" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PageSize="10" CssClass="Normal" Width="100%" GridLines="None">
  <PagerStyle Visible="false" />
  <HeaderStyle CssClass="NormalBold" />
  <Columns>
    <asp:BoundColumn DataField="FolderHierarchy" HeaderText="FolderHierarchy" SortExpression="FolderHierarchy" />
    <asp:BoundColumn DataField="FolderViewCount" HeaderText="FolderViewCount" SortExpression="FolderViewCount" />
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton id="cmdDetails" runat="server" CommandName="Details" CommandArgument="Details" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
<table id="tbNav2" runat="server" class="Normal"><tr>
  <td><asp:ImageButton id="imgFirst" runat="server" CommandName="Page" CommandArgument="F" /> <asp:ImageButton id="imgPrevious" runat="server" CommandName="Page" CommandArgument="P" /></td>
  <td><asp:DropDownList id="cboJumpToPage" runat="server" AutoPostBack="true" /></td>
  <td><asp:ImageButton id="imgNext" runat="server" CommandName="Page" CommandArgument="N" /> <asp:ImageButton id="imgLast" runat="server" CommandName="Page" CommandArgument="L" /></td>
  <td><asp:Label id="lblPageCount" runat="server" /></td>
  <td><asp:Label id="lblPageSize" runat="server" /> <asp:DropDownList id="cboPageSize" runat="server" AutoPostBack="true" /></td>
  <td><asp:Label id="lblTotalRecords" runat="server" /> <asp:Label id="lblRecordCount" runat="server" /></td>
</tr></table>
<table id="tbDetails" runat="server" class="Normal">
  <tr><td><asp:Label id="lblDetFolderViews" runat="server" Text="Folder Views" /></td><td></td></tr>
  <tr><td><asp:Label id="lblDetFolderHierarchy" runat="server" Text="Folder" /></td><td><asp:Label id="lblDetFolderHierarchyValue" runat="server" /></td></tr>
  <tr><td><asp:Label id="lblDetDocumentName" runat="server" Text="" /></td><td></td></tr>
  <tr><td><asp:Label id="lblDetTabName" runat="server" Text="Page" /></td><td><asp:Label id="lblDetTabNameValue" runat="server" /></td></tr>
  <tr><td><asp:Label id="lblDetDocumentDownloads" runat="server" Text="Views" /></td><td></td></tr>
  <tr><td colspan="2"><asp:Repeater id="repDetDocumentDownloads" runat="server"><HeaderTemplate><table class="Normal"></HeaderTemplate><ItemTemplate><tr><td><%# Eval("FolderStatsTimestamp") %></td><td><%# Eval("DNNUserFullName") %></td><td><%# Eval("TabName") %></td></tr></ItemTemplate><FooterTemplate></table></FooterTemplate></asp:Repeater></td></tr>
</table>
<asp:Label id="lblDocument" runat="server" CssClass="Normal" />
<asp:ImageButton id="cmdEdit" runat="server" Visible="false" /><asp:HyperLink id="lnkDownload" runat="server" Visible="false" />
<p><asp:HyperLink id="cmdBack" runat="server" CssClass="CommandButton" Text="Back" /></p>
</div>
