<%-- Stand-in for the DNN blog module's entry editor (code: stubs/DotNetNuke.Modules.Blog). --%>
<%@ Control Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.Blog.EditEntry" %>
<asp:Label id="lblMessage" runat="server" CssClass="NormalRed" />
<asp:Panel id="pnlEntry" runat="server">
  <div><asp:Label id="lblTitle" runat="server" AssociatedControlID="txtTitle" Text="Title" /> <asp:TextBox id="txtTitle" runat="server" Columns="60" /></div>
  <div><asp:Label id="lblEntry" runat="server" AssociatedControlID="txtEntry" Text="Entry" /></div>
  <asp:TextBox id="txtEntry" runat="server" TextMode="MultiLine" Rows="8" Columns="80" />
  <div><asp:CheckBox id="chkPublished" runat="server" Text="Published" /></div>
  <asp:LinkButton id="cmdUpdate" runat="server" Text="Update" OnClick="cmdUpdate_Click" />
  <asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" OnClick="cmdCancel_Click" CausesValidation="false" />
</asp:Panel>
