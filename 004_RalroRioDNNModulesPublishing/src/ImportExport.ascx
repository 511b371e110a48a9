<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ImportExportControl" %>
<asp:Button ID="cmdExport" runat="server" Text="Export to XML" OnClick="cmdExport_Click" />
<asp:Button ID="cmdImport" runat="server" Text="Import the XML file" OnClick="cmdImport_Click" />
<div><asp:Label ID="lblMessage" runat="server" /></div>
