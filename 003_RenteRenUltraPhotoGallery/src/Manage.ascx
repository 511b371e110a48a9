<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Manage" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="NumericPagination" Src="~/DesktopModules/UltraMediaGallery/NumericPagination.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<upg:NumericPagination id="ucNumericPagination" runat="server" />
<asp:DropDownList id="cboPageSize" runat="server" />
<!-- TODO DataList lstPhotoList -->
<asp:DropDownList id="cboMediaType" runat="server" />
<asp:DropDownList id="cboParentAlbum" runat="server" />
<asp:ImageButton id="imgSync" runat="server" />
<asp:TextBox id="txtApplyDrag" runat="server" />
<asp:RadioButtonList id="optInfo" runat="server" />
