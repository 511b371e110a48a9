<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.AuthorHeaderBase" %>
<asp:Label ID="lblMessage" runat="server" />
<h2><asp:Literal ID="litAuthorName" runat="server" /></h2>
<h3><asp:Literal ID="litAuthorTitle" runat="server" /></h3>
<asp:Literal ID="litAuthorImage" runat="server" /><asp:Literal ID="litAuthorImageResizepix" runat="server" /><asp:Literal ID="litAuthorImageResizeper" runat="server" />
<asp:TextBox ID="txtAuthorHiddenpix" runat="server" style="display:none" /><asp:TextBox ID="txtAuthorHiddenper" runat="server" style="display:none" />
<div><asp:Literal ID="litAuthorBio" runat="server" /></div>
<div><asp:Literal ID="litAuthorKeywords" runat="server" /></div>
