<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.PhotoCalendar" %>
<table class="UMGCalendar">
<tr><td colspan="<%= WeekCalendar ? 8 : 7 %>" class="MonthHeader" align="center"><asp:LinkButton id="lnkPreviousMonth" runat="server" CssClass="MonthLink" /> &lt; <asp:Label id="lblCurrentMonth" runat="server" CssClass="CurrentMonth" /><asp:LinkButton id="lnkCurrentMonth" runat="server" CssClass="CurrentMonth" /> &gt; <asp:LinkButton id="lnkNextMonth" runat="server" CssClass="MonthLink" /></td></tr>
<tr><%= WeekCalendarHeader %><td class="Weekday">Sun</td><td class="Weekday">Mon</td><td class="Weekday">Tue</td><td class="Weekday">Wed</td><td class="Weekday">Thu</td><td class="Weekday">Fri</td><td class="Weekday">Sat</td></tr>
<asp:Repeater id="lstCalendar" runat="server"><ItemTemplate><%# LineStart %><%# ((RenteRen.UltraPhotoGallery.PhotoCalendarCellInfo)Container.DataItem).CellText %><%# LineEnd %></ItemTemplate></asp:Repeater>
</table>
<asp:Panel id="pnlShoppingCart" runat="server" Visible="false"><table id="tblMyCart" runat="server"><tr><td></td></tr></table></asp:Panel>
