<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.TagListSetting" %>
<table class="UMGSettings">
<tr><td>Gallery</td><td><asp:DropDownList id="cboModuleTabId" runat="server" /></td></tr>
<tr><td>Tags</td><td><asp:DropDownList id="cboMaxResults" runat="server"><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="0">All</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Most used first</td><td><asp:RadioButton id="rdoArticles" runat="server" GroupName="Sorting" Text="By use" /> <asp:RadioButton id="rdoCreatedByDate" runat="server" GroupName="Sorting" Text="Newest" /></td></tr>
<tr><td>Tag template</td><td><asp:TextBox id="txtBodyTemplate" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
</table>
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
