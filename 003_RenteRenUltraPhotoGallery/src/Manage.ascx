<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Manage" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/UMGCallback.js") %>"></script>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Albums.js") %>"></script>
<upg:Header id="ctlHeader" runat="server" />
<div class="UMGFilter">
<asp:DropDownList id="cboParentAlbum" runat="server" AutoPostBack="true" />
<asp:DropDownList id="cboMediaType" runat="server" AutoPostBack="true">
<asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="1">Images</asp:ListItem><asp:ListItem Value="2">Videos</asp:ListItem><asp:ListItem Value="4">Audios</asp:ListItem><asp:ListItem Value="8">Flashs</asp:ListItem>
</asp:DropDownList>
<asp:DropDownList id="cboPageSize" runat="server" AutoPostBack="true">
<asp:ListItem>2</asp:ListItem><asp:ListItem Selected="True">10</asp:ListItem><asp:ListItem>50</asp:ListItem>
</asp:DropDownList>
<asp:ImageButton id="imgSync" runat="server" ImageUrl="~/images/save.gif" AlternateText="Synchronize" />
</div>
<asp:DataList id="lstPhotoList" runat="server" CssClass="UMGPhotos">
<ItemTemplate><table><tr>
<td><%# GetThumb((RenteRen.UltraPhotoGallery.PhotoInfo)Container.DataItem) %></td>
<td><input type="text" data-field="title" value="<%# HttpUtility.HtmlAttributeEncode((string)Eval("Title")) %>" />
<textarea data-field="description"><%# HttpUtility.HtmlEncode((string)Eval("Description")) %></textarea>
<input type="text" data-field="tags" value="<%# HttpUtility.HtmlAttributeEncode((string)Eval("TagStringForEdit")) %>" />
<input type="button" value="Save" onclick="return umgCallbackSave(this, 'Manage', <%# Eval("ItemId") %>, ['title', 'description', 'tags']);" />
<a href="<%# EditUrl("PhotoId", Eval("ItemId").ToString(), "EditPhoto") %>">Edit</a>
<asp:ImageButton id="imgDelete" runat="server" ImageUrl="~/images/delete.gif" AlternateText="Delete" ToolTip='<%# Eval("ItemId") %>' OnClick="imgDelete_Click" />
<asp:Label id="lblSortOrder" runat="server" Visible="false" Text='<%# Eval("SortOrder") %>' />
<asp:Label id="lblPhotoId" runat="server" Visible="false" Text='<%# Eval("ItemId") %>' /></td>
</tr></table></ItemTemplate>
</asp:DataList>
<upg:NumericPagination id="ucNumericPagination" runat="server" />
<label>Move (from/to)</label> <asp:TextBox id="txtApplyDrag" runat="server" AutoPostBack="true" Columns="6" />
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
