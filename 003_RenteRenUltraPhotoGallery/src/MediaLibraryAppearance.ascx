<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MediaLibraryAppearance" %>
<table>
<tr><td>Popup theme</td><td><asp:DropDownList id="rdoTheme" runat="server"><asp:ListItem Value="rounded-white">Rounded white</asp:ListItem><asp:ListItem Value="dark">Dark</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Popup border</td><td><asp:DropDownList id="rdoWrapperClass" runat="server"><asp:ListItem Value="">None</asp:ListItem><asp:ListItem Value="borderless">Borderless</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Group media by</td><td><asp:DropDownList id="lstGroupMediaBy" runat="server"><asp:ListItem Value="month">Month</asp:ListItem><asp:ListItem Value="year">Year</asp:ListItem><asp:ListItem Value="day">Day</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Shown first</td><td><asp:DropDownList id="lstDefaultChoices" runat="server"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem Value="/images">Images</asp:ListItem><asp:ListItem Value="/videos">Videos</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Date grouped on</td><td><asp:DropDownList id="lstGroupDate" runat="server"><asp:ListItem Value="takenDate">Date taken</asp:ListItem><asp:ListItem Value="createdDate">Date added</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Or path shown first</td><td><asp:TextBox id="txtDefaultChoices" runat="server" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
