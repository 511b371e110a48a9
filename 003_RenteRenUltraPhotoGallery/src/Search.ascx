<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Search" %>
<asp:Panel id="pnlKeyword" runat="server" CssClass="UMGSearchBox" DefaultButton="btnSearch"><asp:TextBox id="txtKeyword" runat="server" /> <asp:Button id="btnSearch" runat="server" Text="Search" /></asp:Panel>
<asp:Label id="lblMessage" runat="server" CssClass="Normal" />
<div class="UMGSearchResults"><asp:Repeater id="rptResults" runat="server"><ItemTemplate><div class="UMGItem"><%# GetResult((RenteRen.UltraPhotoGallery.PhotoInfo)Container.DataItem) %></div></ItemTemplate></asp:Repeater></div>
