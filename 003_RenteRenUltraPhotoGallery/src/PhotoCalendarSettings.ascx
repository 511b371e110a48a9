<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.PhotoCalendarSettings" %>
<table class="UMGSettings">
<tr><td>Gallery</td><td><asp:DropDownList id="cboModules" runat="server" /></td></tr>
<tr><td>First month shown</td><td><asp:DropDownList id="cboMonths" runat="server" /></td></tr>
<tr><td>Views</td><td><asp:CheckBox id="chkWeekCalendar" runat="server" Text="Week column" /><br />
<asp:CheckBox id="chkGroupbyTakendate" runat="server" Text="By the date the photo was taken (else added)" /><br />
<asp:CheckBox id="chkUseLightbox" runat="server" Text="Open the photos of a day in the lightbox" /></td></tr>
</table>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
