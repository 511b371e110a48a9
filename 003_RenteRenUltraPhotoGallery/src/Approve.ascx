<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Approve" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboPageSize" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem></asp:DropDownList>
<asp:DataList id="lstPhotoList" runat="server" CssClass="UMGPhotos">
<ItemTemplate>
<asp:CheckBox id="chkSelection" runat="server" />
<%# GetThumb((RenteRen.UltraPhotoGallery.PhotoInfo)Container.DataItem) %>
<span class="UMGTitle"><%# HttpUtility.HtmlEncode((string)Eval("Title")) %></span>
<span class="UMGAuthor"><%# GetAlbumOwner((int)Eval("CreatedByUser")) %></span>
<asp:ImageButton id="imgApprove" runat="server" ImageUrl="~/images/save.gif" AlternateText="Approve" ToolTip='<%# Eval("ItemId") %>' OnClick="imgDelete_Click" />
<asp:ImageButton id="imgDelete" runat="server" ImageUrl="~/images/delete.gif" AlternateText="Reject" ToolTip='<%# Eval("ItemId") %>' OnClick="imgDelete_Click" />
</ItemTemplate>
</asp:DataList>
<upg:NumericPagination id="ucNumericPagination" runat="server" />
<asp:Button id="btnApprove" runat="server" Text="Approve selected" /> <asp:Button id="btnReject" runat="server" Text="Reject selected" />
