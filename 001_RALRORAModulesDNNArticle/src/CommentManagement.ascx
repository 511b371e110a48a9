<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.CommentManagement" %>
<%@ Register TagPrefix="dnnarticle" TagName="PageNav" Src="PageNav.ascx" %>
<asp:DataList id="lstComments" runat="server" CssClass="DNNArticleCommentManagement">
  <ItemTemplate>
    <div class="DNNArticleCommentItem"><%# GetCommentContent(Container.DataItem, "") %>
      <asp:LinkButton id="cmdHide" runat="server" CommandName="Hide" CommandArgument='<%# Eval("CommentID") %>' CssClass='<%# GetApproveCSS((bool)Eval("Hidden")) %>' Text='<%# GetApproveText((bool)Eval("Hidden")) %>' />
      <asp:LinkButton id="cmdDeleteComment" runat="server" CommandName="Delete" CommandArgument='<%# Eval("CommentID") %>' CssClass="CommandButton" resourcekey="cmdDelete" /></div>
  </ItemTemplate>
</asp:DataList>
<dnnarticle:PageNav id="MyPageNav" runat="server" />
<asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" />
