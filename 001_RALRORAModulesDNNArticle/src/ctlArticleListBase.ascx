<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlArticleListBase" %>
<%@ Register TagPrefix="dnnarticle" TagName="PageNav" Src="PageNav.ascx" %>
<asp:PlaceHolder id="plBegin" runat="server" />
<asp:DataList id="lstContent" runat="server" CssClass="DNNArticleList">
  <ItemTemplate><asp:HyperLink id="lkEdit" runat="server" ImageUrl="~/images/edit.gif" Text="Edit" Visible="false" /> <asp:Label id="lblNoApproved" runat="server" CssClass="NormalRed" Visible="false" /><asp:PlaceHolder id="pl" runat="server" /></ItemTemplate>
</asp:DataList>
<asp:Repeater id="rptContent" runat="server">
  <ItemTemplate><asp:HyperLink id="lkEdit" runat="server" ImageUrl="~/images/edit.gif" Text="Edit" Visible="false" /> <asp:Label id="lblNoApproved" runat="server" CssClass="NormalRed" Visible="false" /><asp:PlaceHolder id="pl" runat="server" /></ItemTemplate>
</asp:Repeater>
<asp:PlaceHolder id="plEnd" runat="server" />
<dnnarticle:PageNav id="MyPageNav" runat="server" />
