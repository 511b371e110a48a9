<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlComment" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="dnnweb" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<table id="Table1" runat="server" class="DNNArticleComments"><tr><td>
  <dnn:SectionHeadControl id="dshComment" runat="server" Section="tblComment" />
  <table id="tblComment" runat="server">
    <tr><td><asp:Label id="lbNoComment" runat="server" CssClass="Normal" />
      <asp:DataList id="lstComments" runat="server">
        <ItemTemplate>
          <div class="DNNArticleCommentItem"><%# GetCommentContent(Container.DataItem, "") %>
          <asp:PlaceHolder id="plManage" runat="server" Visible='<%# IsEditable %>'>
            <asp:LinkButton id="cmdHide" runat="server" CommandName="Hide" CommandArgument='<%# Eval("CommentID") %>' CausesValidation="false" CssClass='<%# GetApproveCSS((bool)Eval("Hidden")) %>' Text='<%# GetApproveText((bool)Eval("Hidden")) %>' />
            <asp:LinkButton id="cmdDeleteComment" runat="server" CommandName="Delete" CommandArgument='<%# Eval("CommentID") %>' CausesValidation="false" CssClass="CommandButton" Text="Delete" />
          </asp:PlaceHolder></div>
        </ItemTemplate>
      </asp:DataList></td></tr>
    <tr id="trComment" runat="server"><td>
      <table id="tbComment" runat="server">
        <tr id="trName" runat="server"><td><asp:Label id="plYourName" runat="server" CssClass="SubHead" /></td>
          <td><asp:TextBox id="txtYourName" runat="server" ValidationGroup="Comment" /><asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtYourName" Display="Dynamic" ErrorMessage="*" CssClass="NormalRed" ValidationGroup="Comment" /></td></tr>
        <tr id="trEmail" runat="server"><td><asp:Label id="lbEmail" runat="server" CssClass="SubHead" /></td><td><asp:TextBox id="txtEmail" runat="server" /></td></tr>
        <tr id="trWebsite" runat="server"><td><asp:Label id="lbWebSite" runat="server" CssClass="SubHead" /></td><td><asp:TextBox id="txtWebSite" runat="server" /></td></tr>
        <tr><td><asp:Label id="plCommentTitle" runat="server" CssClass="SubHead" /></td>
          <td><asp:TextBox id="txtTitle" runat="server" Columns="50" ValidationGroup="Comment" /><asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="txtTitle" Display="Dynamic" ErrorMessage="*" CssClass="NormalRed" ValidationGroup="Comment" /></td></tr>
        <tr><td><asp:Label id="plComment" runat="server" CssClass="SubHead" /></td>
          <td><asp:TextBox id="txtComment" runat="server" TextMode="MultiLine" Columns="50" Rows="5" ValidationGroup="Comment" /><asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtComment" Display="Dynamic" ErrorMessage="*" CssClass="NormalRed" ValidationGroup="Comment" resourcekey="valComment" /></td></tr>
        <tr><td></td><td><dnnweb:CaptchaControl id="CaptchaControl1" runat="server" /></td></tr>
      </table>
      <asp:Button id="btnComment" runat="server" ValidationGroup="Comment" />
      <asp:Label id="lbMessage" runat="server" CssClass="Normal" /></td></tr>
  </table>
</td></tr></table>
