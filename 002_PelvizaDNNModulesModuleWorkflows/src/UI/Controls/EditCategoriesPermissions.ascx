<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.EditCategoriesPermissions" %>
<%@ Register TagPrefix="dnnwc" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="mwsc" Namespace="Pelviza.DNN.Modules.ModuleWorkflows.Security.Controls" Assembly="Pelviza.DNN.Modules.ModuleWorkflows" %>
<div>
  <asp:Label id="lblSelectCategories" runat="server" AssociatedControlID="ddlSelectCategories" Text="Category" />
  <asp:DropDownList id="ddlSelectCategories" runat="server" AutoPostBack="true" />
</div>
<mwsc:CategoriesPermissionGrid id="dgCatPerm" runat="server" />
<asp:LinkButton id="lnkUpdate" runat="server" CssClass="CommandButton" Text="Update the roles of the category" />
<asp:LinkButton id="lnkBack" runat="server" CssClass="CommandButton" Text="Back" CausesValidation="false" />
<dnnwc:PropertyEditorControl id="peFiltering" runat="server" />
<dnnwc:CommandButton id="cmdSave" runat="server" ResourceKey="cmdSave" CssClass="CommandButton" />
<dnnwc:CommandButton id="cmdReset" runat="server" ResourceKey="cmdReset" CssClass="CommandButton" CausesValidation="false" />
