<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.FreeContentListSettings" %>
<table class="UMGSettings">
<tr><td>Gallery</td><td><asp:DropDownList id="cboModuleTabId" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>Content</td><td><asp:DropDownList id="cboContentType" runat="server" AutoPostBack="true">
<asp:ListItem Value="Photos">Photos</asp:ListItem><asp:ListItem Value="Medias">Medias</asp:ListItem><asp:ListItem Value="Videos">Videos</asp:ListItem><asp:ListItem Value="Audios">Audios</asp:ListItem>
<asp:ListItem Value="Flashs">Flashs</asp:ListItem><asp:ListItem Value="Comments">Comments</asp:ListItem><asp:ListItem Value="Albums">Albums</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Sort by</td><td><asp:DropDownList id="cboSortBy" runat="server" AutoPostBack="true">
<asp:ListItem Value="Latest">Latest</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="Rating">Rating</asp:ListItem><asp:ListItem Value="SpeceficUser's">Specific user's</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboSortBy2" runat="server"><asp:ListItem Value="Latest">Latest</asp:ListItem><asp:ListItem Value="Oldest">Oldest</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboSortBy3" runat="server"><asp:ListItem Value="SortOrder">Sort Order</asp:ListItem><asp:ListItem Value="Latest">Latest</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem></asp:DropDownList>
<asp:Panel id="pnlUserKey" runat="server">User key (address parameter) <asp:TextBox id="txtUserKey" runat="server" /></asp:Panel></td></tr>
<asp:Panel id="pnlInAlbum" runat="server"><tr><td>Album</td><td><asp:DropDownList id="cboAlbums" runat="server" DataTextField="Title" DataValueField="ItemId" /></td></tr></asp:Panel>
<asp:Panel id="pnlUseLightbox" runat="server"><tr><td>Lightbox</td><td><asp:CheckBox id="chkUseLightbox" runat="server" Text="Open in the lightbox" /></td></tr></asp:Panel>
<tr><td>Items</td><td><asp:DropDownList id="cboMaxResults" runat="server"><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="0">All</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Templates</td><td><asp:RadioButton id="rdoCoreTemplates" runat="server" GroupName="Templates" Text="Core" AutoPostBack="true" /> <asp:DropDownList id="cboCoreTemplates" runat="server" />
<asp:RadioButton id="rdoCustomTemplates" runat="server" GroupName="Templates" Text="Custom" AutoPostBack="true" />
<asp:Panel id="pnlCustomTemplates" runat="server">
Header<br /><asp:TextBox id="txtHtmlHeader" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /><br />
Body<br /><asp:TextBox id="txtHtmlBody" runat="server" TextMode="MultiLine" Rows="5" Columns="60" /><br />
Separator<br /><asp:TextBox id="txtHtmlSeparator" runat="server" TextMode="MultiLine" Rows="2" Columns="60" /><br />
Footer<br /><asp:TextBox id="txtHtmlFooter" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></asp:Panel></td></tr>
</table>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
