<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SharePG" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:DropDownList id="cboPresentation" runat="server" DataTextField="Name" DataValueField="ItemId" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:Button id="btnUpdate" runat="server" Text="Update" />
<asp:Label id="lblShareLink" runat="server" />
