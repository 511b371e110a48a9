<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.MiveVioView" %>
<%@ Register TagPrefix="xs" TagName="UploadDocument" Src="XSUploadDocument.ascx" %>
<div class="Normal">
<asp:DropDownList id="cboFolder" runat="server" AutoPostBack="true" DataTextField="FolderName" DataValueField="FolderId" />
<a id="cmdUpload" runat="server" href="javascript:void(0)" class="CommandButton"></a>
<asp:Repeater id="repDocuments" runat="server">
  <HeaderTemplate><table class="xsDocuments"></HeaderTemplate>
  <ItemTemplate><tr><td><a href='<%# GetDownloadUrl(Container.DataItem) %>' target="_blank"><%# HttpUtility.HtmlEncode((string)Eval("DocumentName")) %></a></td><td><%# Eval("DocumentSizeKb") %></td><td><%# Eval("DocumentDate_UploadedFormatted") %></td></tr></ItemTemplate>
  <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<asp:Label id="lblNoDocuments" runat="server" />
</div>
<div id="divXSDetail" runat="server"><xs:UploadDocument id="xsUploadDocument" runat="server" /></div>
