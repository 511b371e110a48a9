<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ContentTypeHeaderBase" %>
<asp:Label ID="lblMessage" runat="server" />
<h2><asp:Literal ID="litContentTypeName" runat="server" /></h2>
<h3><asp:Literal ID="litContentTypeTitle" runat="server" /></h3>
<asp:Literal ID="litContentTypeImage" runat="server" /><asp:Literal ID="litContentTypeImageResizepix" runat="server" /><asp:Literal ID="litContentTypeImageResizeper" runat="server" />
<asp:TextBox ID="txtContentTypeHiddenpix" runat="server" style="display:none" /><asp:TextBox ID="txtContentTypeHiddenper" runat="server" style="display:none" />
<div><asp:Literal ID="litContentTypeDescription" runat="server" /></div>
<div><asp:Literal ID="litContentTypeKeywords" runat="server" /></div>
