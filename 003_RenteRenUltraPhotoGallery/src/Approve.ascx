<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Approve" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<upg:NumericPagination id="ucNumericPagination" runat="server" />
<asp:DropDownList id="cboPageSize" runat="server" />
<!-- TODO DataList lstPhotoList -->
<asp:Button id="btnApprove" runat="server" Text="btnApprove" />
<asp:Button id="btnReject" runat="server" Text="btnReject" />
<asp:RadioButtonList id="optInfo" runat="server" />
