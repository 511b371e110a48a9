<%@ Control Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.FckImageUpload" %>
<input type="hidden" id="hidden_filePath" runat="server" />
<asp:Literal ID="litImage" runat="server" />
<asp:Button ID="btnBrowse" runat="server" UseSubmitBehavior="false" />
<asp:Button ID="btnRemove" runat="server" OnClick="btnRemove_Click" />
