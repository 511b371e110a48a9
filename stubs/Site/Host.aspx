<%-- Stand-in for DNN's host pages: runs a scheduled task, indexes search, exports, imports and upgrades a module (code: stubs/DotNetNuke/HostPages.cs). --%>
<%@ Page Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Framework.HostPage" %>
<!DOCTYPE html>
<html>
<head><title>Host</title></head>
<body>
<form id="Form" runat="server">
<p><a href="Default.aspx">Home</a></p>
<h2>Schedule</h2>
<asp:Repeater id="rptSchedule" runat="server" OnItemCommand="rptSchedule_ItemCommand">
  <ItemTemplate><div class="scheduleItem"><%# Eval("TypeFullName") %> <asp:LinkButton id="cmdRun" runat="server" Text="Run Now" CommandName="Run" CommandArgument='<%# Eval("ScheduleID") %>' /></div></ItemTemplate>
</asp:Repeater>
<asp:Literal id="litHistory" runat="server" />
<h2>Search</h2>
<asp:Button id="cmdIndex" runat="server" Text="Re-Index Content" OnClick="cmdIndex_Click" />
<asp:GridView id="grdSearch" runat="server" AutoGenerateColumns="true" />
<h2>Export / Import</h2>
<asp:DropDownList id="ddlModules" runat="server" />
<asp:Button id="cmdExport" runat="server" Text="Export" OnClick="cmdExport_Click" />
<asp:Button id="cmdImport" runat="server" Text="Import" OnClick="cmdImport_Click" /><br />
<asp:TextBox id="txtContent" runat="server" TextMode="MultiLine" Rows="10" Columns="80" />
<asp:Label id="lblMessage" runat="server" />
<h2>Upgrade</h2>
<asp:Repeater id="rptUpgrade" runat="server" OnItemCommand="rptUpgrade_ItemCommand">
  <ItemTemplate><div class="upgradeItem"><%# Eval("ModuleName") %> <%# Eval("Version") %> <asp:LinkButton id="cmdUpgrade" runat="server" Text="Upgrade" CommandArgument='<%# Eval("DesktopModuleID") %>' /></div></ItemTemplate>
</asp:Repeater>
</form>
</body>
</html>
