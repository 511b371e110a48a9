<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.XSFileUploader" %>
<%@ Register TagPrefix="xs" TagName="Help" Src="../Help/XSHelp.ascx" %>
<%@ Register TagPrefix="neatupload" Namespace="Brettle.Web.NeatUpload" Assembly="Brettle.Web.NeatUpload" %>
<table id="tbFileUpload" class="Normal">
  <tr>
    <td><xs:Help id="hlpDocumentFile" runat="server" /> <asp:Label id="lblDocumentFile" runat="server" /></td>
    <td>
      <asp:Panel id="pnStandardFileUpload" runat="server"><input type="file" id="filFileUpload" runat="server" /></asp:Panel>
      <asp:Panel id="pnBigFileUpload" runat="server"><neatupload:InputFile id="filFileUpload1" runat="server" /></asp:Panel>
    </td>
  </tr>
  <tr>
    <td><xs:Help id="hlpDocumentUnzip" runat="server" /> <asp:Label id="lblDocumentUnzip" runat="server" /></td>
    <td><asp:CheckBox id="chxDocumentUnzip" runat="server" /></td>
  </tr>
  <tr>
    <td><xs:Help id="hlpDocumentOverwrite" runat="server" /> <asp:Label id="lblDocumentOverwrite" runat="server" /></td>
    <td><asp:CheckBox id="chxDocumentOverwrite" runat="server" /></td>
  </tr>
  <tr id="trProgressBar" runat="server">
    <td><xs:Help id="hlpUploadProgress" runat="server" /> <asp:Label id="lblUploadProgress" runat="server" /></td>
    <td><neatupload:ProgressBar id="progressBarId" runat="server" /></td>
  </tr>
  <tr id="trNoProgressBar" runat="server"><td colspan="2"></td></tr>
  <tr>
    <td colspan="2"><asp:LinkButton id="cmdUpload" runat="server" CssClass="CommandButton" /> <asp:LinkButton id="cmdCancel" runat="server" CssClass="CommandButton" CausesValidation="false" /></td>
  </tr>
</table>
