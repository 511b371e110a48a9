<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleListSettings" %>
<%@ Register TagPrefix="pf" TagName="Image" Src="~/DesktopModules/RalroRioPublish/Resources/controls/FckImageUpload.ascx" %>
<div><asp:Label runat="server" AssociatedControlID="ddlTemplate" Text="Template" /> <asp:DropDownList ID="ddlTemplate" runat="server" /></div>
<div><asp:Label runat="server" AssociatedControlID="ddlListContent" Text="Lists" />
<asp:DropDownList ID="ddlListContent" runat="server">
  <asp:ListItem Value="Articles">Articles</asp:ListItem>
  <asp:ListItem Value="Category">Categories</asp:ListItem>
  <asp:ListItem Value="Region">Regions</asp:ListItem>
  <asp:ListItem Value="Issue">Issues</asp:ListItem>
</asp:DropDownList></div>
<div><asp:Label runat="server" AssociatedControlID="txtArticlesPerPage" Text="Articles per page" /> <asp:TextBox ID="txtArticlesPerPage" runat="server" /></div>
<div>Slideshow next button <pf:Image ID="ctlNextButton" runat="server" HomeDirectory="Portals/0/" CurrentFolder="" BrowseText="Browse" RemoveText="Remove" ThumbWidth="100" Width="640" Height="480" Scrollbars="true" Name="ImageGallery" /></div>
<div><asp:HyperLink ID="lnkImportExport" runat="server" Text="XML export and import of the articles" /></div>
