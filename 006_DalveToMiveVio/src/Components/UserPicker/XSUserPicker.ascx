<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.XSUserPicker" %>
<div class="Normal">
<asp:Repeater id="repUserLetterFilter" runat="server"><ItemTemplate><a href='<%# GetUserLetterFilterURL(Container.DataItem, "0") %>'><%# Container.DataItem %></a> </ItemTemplate></asp:Repeater>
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
    <asp:BoundColumn DataField="Username" HeaderText="Username" SortExpression="Username" />
    <asp:BoundColumn DataField="FullName" HeaderText="FullName" SortExpression="FullName" />
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton id="cmdSelect" runat="server" CommandName="Select" CommandArgument="Select" /></ItemTemplate></asp:TemplateColumn>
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
<asp:Label id="lblDocument" runat="server" CssClass="Normal" />
</div>
