<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.MiveVioView" %>
<%@ Register TagPrefix="xs" TagName="UploadDocument" Src="XSUploadDocument.ascx" %>
<div class="Normal">
<asp:DropDownList id="cboFolder" runat="server" AutoPostBack="true" DataTextField="FolderName" DataValueField="FolderId" />
<asp:DropDownList id="cboCategory" runat="server" AutoPostBack="true" AppendDataBoundItems="true" DataTextField="CategoryName" DataValueField="CategoryId"><asp:ListItem Value="" /></asp:DropDownList>
<a id="cmdUpload" runat="server" href="javascript:void(0)" class="CommandButton"></a>
<span id="spnStatus" runat="server"></span>
<asp:Repeater id="repDocuments" runat="server">
  <HeaderTemplate><table class="xsDocuments"></HeaderTemplate>
  <ItemTemplate><tr><td><a href='<%# GetDownloadUrl(Container.DataItem) %>' target="_blank"><%# HttpUtility.HtmlEncode((string)Eval("DocumentName")) %></a></td><td><%# Eval("DocumentSizeKb") %></td><td><%# Eval("DocumentDate_UploadedFormatted") %></td><td><asp:LinkButton id="cmdTrack" runat="server" CssClass="CommandButton" CommandName="Track" CommandArgument='<%# Eval("DocumentId") %>' Visible='<%# bTrackDoc && !(bool)Eval("DocumentTrackOn") %>' Text='<%# sTrackText %>' /></td></tr></ItemTemplate>
  <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<asp:Label id="lblNoDocuments" runat="server" />
</div>
<div id="divXSDetail" runat="server"><xs:UploadDocument id="xsUploadDocument" runat="server" /></div>
