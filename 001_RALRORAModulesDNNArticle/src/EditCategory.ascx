<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.EditCategory" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="dnnarticle" Namespace="RALRORA.Modules.DNNArticle" Assembly="RALRORA.Modules.DNNArticle" %>
<table class="DNNArticleEditCategory">
  <tr><td><asp:Label id="lbTitle" runat="server" CssClass="SubHead" resourcekey="Title" /></td>
    <td><asp:TextBox id="txtTitle" runat="server" Columns="50" />
      <asp:RequiredFieldValidator id="valTitle" runat="server" ControlToValidate="txtTitle" Display="Dynamic" CssClass="NormalRed" ErrorMessage="Title is required" resourcekey="valTitle" /></td></tr>
  <tr><td><asp:Label id="lbDescription" runat="server" CssClass="SubHead" resourcekey="Description" /></td><td><dnn:TextEditor id="txtDescription" runat="server" Columns="60" Rows="5" /></td></tr>
  <tr><td><asp:Label id="lbImage" runat="server" CssClass="SubHead" resourcekey="Image" /></td><td><dnn:UrlControl id="ctlImage" runat="server" Columns="50" /></td></tr>
  <tr><td><asp:Label id="lbParent" runat="server" CssClass="SubHead" resourcekey="Parent" /></td><td><asp:DropDownList id="cboParent" runat="server" /></td></tr>
  <tr><td><asp:Label id="lbModerator" runat="server" CssClass="SubHead" resourcekey="Moderator" /></td><td><asp:TextBox id="txtModerator" runat="server" Columns="30" /></td></tr>
  <tr><td><asp:Label id="lbAutoApprove" runat="server" CssClass="SubHead" resourcekey="AutoApprove" /></td><td><asp:CheckBox id="chkAutoApprove" runat="server" /></td></tr>
  <tr><td><asp:Label id="lbEmailNotification" runat="server" CssClass="SubHead" resourcekey="EmailNotification" /></td><td><asp:CheckBox id="chkEmailNotification" runat="server" /></td></tr>
  <tr><td><asp:Label id="lbEmailAddress" runat="server" CssClass="SubHead" resourcekey="EmailAddress" /></td><td><asp:TextBox id="txtEmailAddress" runat="server" Columns="50" /></td></tr>
  <tr><td><asp:Label id="lbCategoryLink" runat="server" CssClass="SubHead" resourcekey="CategoryLink" /></td><td><asp:TextBox id="txtCategoryLink" runat="server" Columns="50" /></td></tr>
  <tr><td><asp:Label id="lbPermissions" runat="server" CssClass="SubHead" resourcekey="Permissions" /></td><td><dnnarticle:CategoryPermissionsGrid id="ctlPermissions" runat="server" /></td></tr>
  <tr id="trLanguages" runat="server"><td><asp:Label id="lbLanguages" runat="server" CssClass="SubHead" resourcekey="Languages" /></td>
    <td><asp:DataList id="lstLanguages" runat="server">
        <ItemTemplate><a href='<%# GetLanguageUrl(Eval("ItemID")) %>' class="CommandButton"><%# Eval("Language") %>: <%# Eval("Title") %></a></ItemTemplate>
      </asp:DataList>
      <asp:HyperLink id="lnkAddLanguage" runat="server" CssClass="CommandButton" resourcekey="AddLanguage" /></td></tr>
  <tr id="trMove" runat="server"><td><asp:Label id="lbMoveTo" runat="server" CssClass="SubHead" resourcekey="MoveTo" /></td>
    <td><asp:DropDownList id="cboMoveTo" runat="server" /> <asp:LinkButton id="cmdMoveArticles" runat="server" CssClass="CommandButton" resourcekey="cmdMoveArticles" CausesValidation="false" /></td></tr>
</table>
<asp:Label id="lblMessage" runat="server" CssClass="NormalRed" EnableViewState="false" />
<div>
  <asp:LinkButton id="cmdUpdate" runat="server" CssClass="CommandButton" resourcekey="cmdUpdate" />
  <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" resourcekey="cmdCancel" CausesValidation="false" />
  <asp:LinkButton id="cmdDelete" runat="server" CssClass="CommandButton" resourcekey="cmdDelete" CausesValidation="false" />
</div>
