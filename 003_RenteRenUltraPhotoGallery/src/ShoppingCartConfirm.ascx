<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ShoppingCartConfirm" %>
<div class="UMGConfirmOrder">
<asp:Label id="lblCartDetail" runat="server" CssClass="SubHead" Text="Your order" />
<asp:DataList id="lstCartDetail" runat="server" CssClass="UMGCart" ItemStyle-CssClass="CartItem_Normal" AlternatingItemStyle-CssClass="CartItem_Alternating">
<ItemTemplate><img src="<%# HttpUtility.HtmlAttributeEncode((string)Eval("Tn")) %>" alt="" /> <span class="CartItem_ItemHeader"><%# HttpUtility.HtmlEncode((string)Eval("Title")) %></span> <span class="CartItem_Price"><%# GetDisplayPrice((int)Eval("PhotoId")) %></span></ItemTemplate>
</asp:DataList>
<div class="CartItem_Footer">Total: <%= Total %></div>
<asp:Label id="lblTerms" runat="server" CssClass="SubHead" Text="Terms" />
<div class="UMGTerms"><asp:Label id="lblTermsDetail" runat="server" /></div>
<asp:CheckBox id="chkAgreeToTerms" runat="server" Text="I agree to the terms" /><br />
<asp:Button id="cmdConfirm" runat="server" Text="Confirm and pay" /> <asp:HyperLink id="lnkContinue" runat="server" Text="Continue shopping" /><br />
<asp:Label id="lblMessage" runat="server" CssClass="NormalRed" />
<asp:Label id="lblTips" runat="server" CssClass="SubHead" Text="Tips" /> <asp:Label id="lblTipsDetail" runat="server" Text="You pay on the payment service's page; your items are listed among your purchased items once the payment is completed." />
</div>
