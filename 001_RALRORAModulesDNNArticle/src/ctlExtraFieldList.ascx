<%@ Control Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ctlExtraFieldList" %>
<asp:PlaceHolder id="plFields" runat="server" />
