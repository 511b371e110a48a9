<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.Category" %>
<asp:Label id="lbError" runat="server" CssClass="NormalRed" Visible="false" resourcekey="lbError" />
<asp:TreeView id="tvCategory" runat="server" />
