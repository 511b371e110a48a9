<%-- Stand-in for the DNN blog module's blog list (code: stubs/DotNetNuke.Modules.Blog). --%>
<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.Blog.BlogList" %>
<asp:Literal id="litBlogs" runat="server" />
<asp:Panel id="pnlNewBlog" runat="server">
  <asp:Label id="lblTitle" runat="server" AssociatedControlID="txtTitle" Text="Title of my blog" />
  <asp:TextBox id="txtTitle" runat="server" />
  <asp:LinkButton id="cmdCreate" runat="server" Text="Create my blog" OnClick="cmdCreate_Click" />
</asp:Panel>
<asp:Panel id="pnlCategories" runat="server">
  <h3>Categories</h3>
  <asp:Literal id="litCategories" runat="server" />
  <asp:Label id="lblCategory" runat="server" AssociatedControlID="txtCategory" Text="New category" />
  <asp:TextBox id="txtCategory" runat="server" />
  <asp:LinkButton id="cmdAddCategory" runat="server" Text="Add the category" OnClick="cmdAddCategory_Click" />
</asp:Panel>
