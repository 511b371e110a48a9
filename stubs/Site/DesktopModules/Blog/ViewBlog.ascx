<%-- Stand-in for the DNN blog module's entries view (code: stubs/DotNetNuke.Modules.Blog). --%>
<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.Blog.ViewBlog" %>
<asp:Literal id="litContent" runat="server" />
<asp:HyperLink id="lnkEdit" runat="server" Text="Edit the entry" />
<asp:HyperLink id="lnkNew" runat="server" Text="New entry" />
