<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlChangeAuthor" %>
<asp:DropDownList id="lstOwner" runat="server" Visible="false" />
<asp:Label id="lblOwner" runat="server" CssClass="Normal" />
<asp:LinkButton id="lnkChange" runat="server" CssClass="CommandButton" CausesValidation="false" />
