<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleTagsControl" %>
<asp:ListBox ID="lstAvailable" runat="server" SelectionMode="Multiple" Rows="6" />
<asp:Button ID="cmdAdd" runat="server" Text="Add &gt;" OnClick="cmdAdd_Click" />
<asp:Button ID="cmdRemove" runat="server" Text="&lt; Remove" OnClick="cmdRemove_Click" />
<asp:ListBox ID="lstAssigned" runat="server" SelectionMode="Multiple" Rows="6" />
<div><asp:Label ID="lblMessage" runat="server" CssClass="NormalRed" /></div>
