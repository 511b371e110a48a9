<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.MediaLibraryAppearance" %>
<asp:DropDownList id="rdoTheme" runat="server"><asp:ListItem Value="rounded-white">Rounded white</asp:ListItem><asp:ListItem Value="dark">Dark</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="rdoWrapperClass" runat="server"><asp:ListItem Value="">None</asp:ListItem><asp:ListItem Value="borderless">Borderless</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="lstGroupMediaBy" runat="server"><asp:ListItem Value="Album">Album</asp:ListItem><asp:ListItem Value="Date">Date</asp:ListItem><asp:ListItem Value="Type">Type</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="lstDefaultChoices" runat="server"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem Value="1">Images</asp:ListItem><asp:ListItem Value="2">Videos</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="lstGroupDate" runat="server"><asp:ListItem Value="Month">Month</asp:ListItem><asp:ListItem Value="Year">Year</asp:ListItem></asp:DropDownList>
<asp:TextBox id="txtDefaultChoices" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
