<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.MiveVioTrack" %>
<div id="divMiveVio" runat="server" class="Normal">
<asp:Label id="lblFilterOptions" runat="server" CssClass="SubHead" Text="Filter Options" />
<p><asp:Label id="lblFolder" runat="server" Text="Folder" /> <asp:DropDownList id="cboFolder" runat="server" DataTextField="FolderName" DataValueField="FolderId" />
<asp:LinkButton id="cmdViewTrack" runat="server" CssClass="CommandButton" Text="View Tracked Documents" />
<asp:Label id="lblMessage" runat="server" CssClass="NormalRed" /></p>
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
    <asp:BoundColumn DataField="DocumentName" HeaderText="DocumentName" SortExpression="DocumentName" />
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton id="cmdTrack" runat="server" CommandName="Track" CommandArgument="Track" /></ItemTemplate></asp:TemplateColumn>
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
<asp:Label id="lblDetTabName" runat="server" Visible="false" /><asp:Label id="lblDetTabNameValue" runat="server" Visible="false" />
<asp:Label id="lblDocument" runat="server" CssClass="Normal" />
<asp:ImageButton id="cmdEdit" runat="server" Visible="false" /><asp:HyperLink id="lnkDownload" runat="server" Visible="false" />
<p><asp:HyperLink id="cmdBack" runat="server" CssClass="CommandButton" Text="Back" /></p>
</div>
