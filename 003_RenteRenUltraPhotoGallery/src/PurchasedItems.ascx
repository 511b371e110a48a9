<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.PurchasedItems" %>
<asp:DataGrid id="lstPurchasedItems" runat="server" AutoGenerateColumns="false" AllowPaging="true" ShowFooter="true" CssClass="UMGPurchasedItems" HeaderStyle-CssClass="CartItem_Header" ItemStyle-CssClass="CartItem_Normal" AlternatingItemStyle-CssClass="CartItem_Alternating">
<Columns>
<asp:TemplateColumn HeaderText="Invoice"><ItemTemplate><%# ((RenteRen.UltraPhotoGallery.PurchasedItemInfo)Container.DataItem).get_InvoiceNo(InvoicePrefix) %></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Item"><ItemTemplate><span class="CartItem_ItemHeader"><%# HttpUtility.HtmlEncode((string)Eval("Title")) %></span></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Price"><ItemTemplate><%# RenteRen.UltraPhotoGallery.Utility.FormatMoney((decimal)Eval("ActualPrice"), (string)Eval("Currency"), false) %></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn HeaderText="Payment Date" DataField="PaymentDate" DataFormatString="{0:d}" />
<asp:TemplateColumn HeaderText="Download"><ItemTemplate><a class="UMGDownload" href='<%# ResolveUrl("~/DesktopModules/UltraMediaGallery/Download.aspx?DownloadId=" + Eval("PhotoId")) %>'>Download</a> <%# HttpUtility.HtmlEncode((string)Eval("ResOriginalName")) %> (<%# FormatFileSize((int)Eval("ResSize")) %>)</ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
