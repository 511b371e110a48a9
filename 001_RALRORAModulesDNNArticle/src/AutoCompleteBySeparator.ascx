<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.AutoCompleteBySeparator" %>
<asp:TextBox id="inputtxt" runat="server" />
