<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.WrapperFooter" %>
<%@ Register TagPrefix="mw" TagName="CategoriesSelector" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/CategoriesSelector.ascx" %>
<%@ Register TagPrefix="mw" TagName="ReactOnBlog" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/ReactOnBlog.ascx" %>
<%@ Register TagPrefix="mw" TagName="ViewRelatedContent" Src="~/DesktopModules/Pelviza.ModuleWorkflows/UI/Controls/ViewRelatedContent.ascx" %>
<asp:Panel id="pnlCatSelect" runat="server"><mw:CategoriesSelector id="ctlCatSelect" runat="server" /></asp:Panel>
<asp:Panel id="pnlReactOnBlog" runat="server"><mw:ReactOnBlog id="ctlReactOnBlog" runat="server" /></asp:Panel>
<asp:Panel id="pnlViewRelatedContent" runat="server"><mw:ViewRelatedContent id="ctlViewRelatedContent" runat="server" /></asp:Panel>
