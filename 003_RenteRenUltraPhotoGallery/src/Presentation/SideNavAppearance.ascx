<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.SideNavAppearance" %>
<asp:LinkButton id="cmdUpdate" runat="server" Text="cmdUpdate" />
<asp:LinkButton id="cmdCancel" runat="server" Text="cmdCancel" />
<asp:LinkButton id="cmdLoadDefault" runat="server" Text="cmdLoadDefault" />
<table id="tblContainer" runat="server"><tr><td></td></tr></table>
<asp:LinkButton id="cmdSaveAsDefault" runat="server" Text="cmdSaveAsDefault" />
<asp:DropDownList id="transition" runat="server" />
<asp:DropDownList id="onClick" runat="server" />
<asp:DropDownList id="thumbnailPosition" runat="server" />
