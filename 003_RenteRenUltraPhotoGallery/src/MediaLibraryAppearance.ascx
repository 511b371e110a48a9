<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MediaLibraryAppearance" %>
<asp:DropDownList id="rdoTheme" runat="server"><asp:ListItem Value="rounded-white">Rounded white</asp:ListItem><asp:ListItem Value="dark">Dark</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="rdoWrapperClass" runat="server"><asp:ListItem Value="">None</asp:ListItem><asp:ListItem Value="borderless">Borderless</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="lstGroupMediaBy" runat="server"><asp:ListItem Value="month">Month</asp:ListItem><asp:ListItem Value="year">Year</asp:ListItem><asp:ListItem Value="day">Day</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="lstDefaultChoices" runat="server"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem Value="/images">Images</asp:ListItem><asp:ListItem Value="/videos">Videos</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="lstGroupDate" runat="server"><asp:ListItem Value="takenDate">Date taken</asp:ListItem><asp:ListItem Value="createdDate">Date added</asp:ListItem></asp:DropDownList>
<asp:TextBox id="txtDefaultChoices" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
