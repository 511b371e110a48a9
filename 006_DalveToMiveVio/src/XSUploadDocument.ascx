<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.XSUploadDocument" %>
<%@ Register TagPrefix="anthem" Namespace="DalveTo.Anthem" Assembly="DalveTo.Anthem" %>
<div id="divXSUploadDocument" runat="server" style="display:none">
<anthem:Panel id="pnlXS" runat="server">
  <asp:Label id="lblTitleFileUpload" runat="server" CssClass="Head" />
  <asp:Label id="lblTitleModerate" runat="server" CssClass="NormalRed" />
  <table id="tbFileUplaod" style="width:100%"><tr><td>
    <anthem:PlaceHolder id="plhIFrame" runat="server"><iframe id="ifFileUpload" runat="server" frameborder="0" style="width:100%;height:240px"></iframe></anthem:PlaceHolder>
  </td></tr></table>
</anthem:Panel>
</div>
