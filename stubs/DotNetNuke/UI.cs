// Stand-in for DNN's skinning and user controls: panes that load a module into its container,
// containers with their action menu, module and page messages, the label and text editor
// controls, and the jQuery registration.
using System;
using System.IO;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security;
using DotNetNuke.UI.Containers;
using DotNetNuke.UI.Skins.Controls;

namespace DotNetNuke.UI.Skins.Controls
{
    public class ModuleMessage
    {
        public enum ModuleMessageType { GreenSuccess, YellowWarning, RedError, BlueInfo }
    }
}

namespace DotNetNuke.UI.Skins
{
    public class Skin
    {
        private readonly System.Collections.Generic.Dictionary<int, ActionEventHandler> actionHandlers = new System.Collections.Generic.Dictionary<int, ActionEventHandler>();

        /// <summary>The skin of the page the control is on (one per request).</summary>
        public static Skin GetParentSkin(Control control)
        {
            // The control argument is not used: one Skin per request is kept in HttpContext.Items
            // and made on the first call. DNN's Skin.GetParentSkin finds the Skin among the
            // control's parents instead.
            HttpContext ctx = HttpContext.Current;
            Skin skin = (Skin)ctx.Items["DotNetNuke.UI.Skins.Skin"];
            if (skin == null) ctx.Items["DotNetNuke.UI.Skins.Skin"] = skin = new Skin();
            return skin;
        }

        /// <summary>A module's handler of the actions of its menu that use the action event.</summary>
        public void RegisterModuleActionEvent(int moduleId, ActionEventHandler e)
        {
            ActionEventHandler current;
            actionHandlers.TryGetValue(moduleId, out current);
            if (current == null || Array.IndexOf(current.GetInvocationList(), e) < 0) actionHandlers[moduleId] = (ActionEventHandler)Delegate.Combine(current, e);
        }

        /// <summary>Calls the handlers the module registered with the chosen action.</summary>
        public void ProcessModuleAction(object sender, ModuleInfo module, ModuleAction action)
        {
            ActionEventHandler handler;
            if (actionHandlers.TryGetValue(module.ModuleID, out handler)) handler(sender, new ActionEventArgs(action, module));
        }

        public static void AddModuleMessage(Control control, string message, ModuleMessage.ModuleMessageType moduleMessageType)
        {
            AddModuleMessage(control, "", message, moduleMessageType);
        }

        public static void AddModuleMessage(PortalModuleBase control, string message, ModuleMessage.ModuleMessageType moduleMessageType)
        {
            AddModuleMessage((Control)control, "", message, moduleMessageType);
        }

        /// <summary>Shows a message above the module, in its container (or at the top of the page).</summary>
        public static void AddModuleMessage(Control control, string heading, string message, ModuleMessage.ModuleMessageType moduleMessageType)
        {
            string html = "<div class=\"dnnModuleMessage " + moduleMessageType + "\">" + (string.IsNullOrEmpty(heading) ? "" : "<strong>" + heading + "</strong> ") + message + "</div>";
            Control c = control;
            while (c != null && !(c is Container)) c = c.Parent;
            if (c != null) ((Container)c).Messages.Controls.Add(new LiteralControl(html));
            else AddPageMessage(control.Page, heading, message, "");
        }

        /// <summary>Shows a message at the top of the page.</summary>
        public static void AddPageMessage(Page page, string heading, string message, string iconSrc)
        {
            Control pane = page.FindControl("MessagePane") ?? page.Form;
            pane.Controls.Add(new LiteralControl("<div class=\"dnnPageMessage\">" + (string.IsNullOrEmpty(heading) ? "" : "<strong>" + heading + "</strong> ") + message + "</div>"));
        }

        public static void AddPageMessage(Control control, string heading, string message, ModuleMessage.ModuleMessageType moduleMessageType)
        {
            // The message type is dropped here, so every page message gets the same dnnPageMessage
            // class. DNN's overload uses the type to style the message.
            AddPageMessage(control.Page, heading, message, "");
        }
    }

    public class SkinController
    {
        /// <summary>Expands [G] (host skins) and [L] (portal skins) in a skin or container source.</summary>
        public static string FormatSkinSrc(string skinSrc, PortalSettings portalSettings)
        {
            if (string.IsNullOrEmpty(skinSrc)) return skinSrc;
            return skinSrc.Replace("[G]", DotNetNuke.Common.Globals.HostPath).Replace("[L]", portalSettings.HomeDirectory);
        }

        public static string FormatSkinPath(string skinSrc)
        {
            if (string.IsNullOrEmpty(skinSrc)) return skinSrc;
            return skinSrc.Substring(0, skinSrc.LastIndexOf('/') + 1);
        }
    }

    /// <summary>A pane of the page: modules are injected into it inside their containers.</summary>
    public class Pane
    {
        public const string DefaultContainerSrc = "~/Portals/_default/Containers/Default/Container.ascx";

        public Pane(HtmlContainerControl pane)
        {
            PaneControl = pane;
        }

        public HtmlContainerControl PaneControl { get; private set; }

        public Container InjectModule(ModuleInfo module)
        {
            return InjectModule(module, module.ModuleControl);
        }

        /// <summary>Loads the module's container, then the given control of the module into its ContentPane.</summary>
        public Container InjectModule(ModuleInfo module, ModuleControlInfo control)
        {
            Page page = PaneControl.Page;
            string src = string.IsNullOrEmpty(module.ContainerSrc) ? DefaultContainerSrc : module.ContainerSrc;
            Container container;
            try { container = (Container)page.LoadControl(ToAppRelative(src)); }
            catch (Exception ex)
            {
                DotNetNuke.Services.Exceptions.Exceptions.LogException(ex);
                container = (Container)page.LoadControl(DefaultContainerSrc);
            }
            container.ID = "ctr" + module.ModuleID;
            container.ModuleConfiguration = module;
            PaneControl.Controls.Add(container);
            // as DNN does, the page links the module.css of the module's folder
            string css = "~/DesktopModules/" + module.DesktopModule.FolderName + "/module.css";
            if (page.Header != null && page.Header.FindControl("css" + module.DesktopModuleID) == null && File.Exists(page.Server.MapPath(css)))
            {
                HtmlLink link = new HtmlLink { ID = "css" + module.DesktopModuleID, Href = page.ResolveUrl(css) };
                link.Attributes["rel"] = "stylesheet";
                page.Header.Controls.Add(link);
            }
            Control ctrl;
            try
            {
                ctrl = page.LoadControl(ToAppRelative("/" + control.ControlSrc.TrimStart('/', '~')));
                ctrl.ID = Path.GetFileNameWithoutExtension(control.ControlSrc);
                PortalModuleBase pmb = ctrl as PortalModuleBase;
                if (pmb != null) pmb.ModuleConfiguration = module;
            }
            catch (Exception ex)
            {
                DotNetNuke.Services.Exceptions.Exceptions.LogException(ex);
                ctrl = new LiteralControl("<div class=\"NormalRed\">Error: " + HttpUtility.HtmlEncode(module.ModuleTitle + " is unavailable. " + ex.Message) + "</div>");
            }
            container.ModuleControl = ctrl;
            container.ContentPane.Controls.Add(ctrl);
            DotNetNuke.Entities.Modules.Communications.ModuleCommunicate.LoadCommunicator(ctrl);
            return container;
        }

        private static string ToAppRelative(string src)
        {
            if (src.StartsWith("~")) return src;
            string app = DotNetNuke.Common.Globals.ApplicationPath;
            if (app != "" && src.StartsWith(app, StringComparison.OrdinalIgnoreCase)) src = src.Substring(app.Length);
            return "~/" + src.TrimStart('/');
        }
    }
}

namespace DotNetNuke.UI.Containers
{
    /// <summary>A module's container: its markup holds a ContentPane for the module control.</summary>
    public class Container : UserControl
    {
        public ModuleInfo ModuleConfiguration { get; set; }
        public Control ModuleControl { get; set; }
        public PlaceHolder Messages { get; private set; }

        public Control ContentPane
        {
            get { return FindControl("ContentPane") ?? this; }
        }

        protected override void OnInit(EventArgs e)
        {
            Messages = new PlaceHolder { ID = "ModuleMessages" };
            Controls.AddAt(0, Messages);
            base.OnInit(e);
        }
    }

    /// <summary>The action menu of a container: the module's actions the user may use, and its Settings.</summary>
    public class ActionsMenu : Control, IPostBackEventHandler
    {
        /// <summary>An action that uses the action event was chosen: the module's registered handlers get it.</summary>
        public void RaisePostBackEvent(string eventArgument)
        {
            Control c = Parent;
            while (c != null && !(c is Container)) c = c.Parent;
            Container container = (Container)c;
            IActionable actionable = container == null ? null : container.ModuleControl as IActionable;
            if (actionable == null) return;
            UserInfo user = UserController.GetCurrentUserInfo();
            ModuleAction action = Find(Actions(actionable), eventArgument);
            if (action != null && Allowed(action, ModuleController.CanEdit(container.ModuleConfiguration, user), user))
                DotNetNuke.UI.Skins.Skin.GetParentSkin(this).ProcessModuleAction(this, container.ModuleConfiguration, action);
        }

        private ModuleActionCollection actions;

        /// <summary>The module's actions, asked for once per request so that their ids stay those the menu showed.</summary>
        private ModuleActionCollection Actions(IActionable actionable)
        {
            return actions ?? (actions = actionable.ModuleActions);
        }

        private static ModuleAction Find(ModuleActionCollection actions, string id)
        {
            foreach (ModuleAction action in actions)
            {
                if (action.ID.ToString() == id) return action;
                ModuleAction child = Find(action.Actions, id);
                if (child != null) return child;
            }
            return null;
        }

        protected override void Render(HtmlTextWriter writer)
        {
            Control c = Parent;
            while (c != null && !(c is Container)) c = c.Parent;
            Container container = (Container)c;
            if (container == null || container.ModuleConfiguration == null) return;
            ModuleInfo module = container.ModuleConfiguration;
            UserInfo user = UserController.GetCurrentUserInfo();
            StringBuilder html = new StringBuilder();
            bool canEdit = ModuleController.CanEdit(module, user);
            IActionable actionable = container.ModuleControl as IActionable;
            if (actionable != null)
                foreach (ModuleAction action in Actions(actionable)) Write(html, action, canEdit, user);
            if (canEdit)
                html.Append("<a class=\"dnnAction\" href=\"" + HttpUtility.HtmlAttributeEncode(DotNetNuke.Common.Globals.NavigateURL(module.TabID, "Module", "ModuleId=" + module.ModuleID)) + "\">Settings</a> ");
            if (html.Length > 0) writer.Write("<div class=\"dnnActions\">" + html + "</div>");
        }

        private static bool Allowed(ModuleAction action, bool canEdit, UserInfo user)
        {
            if (!action.Visible) return false;
            switch (action.Secure)
            {
                case SecurityAccessLevel.Host: return user.IsSuperUser;
                case SecurityAccessLevel.Admin: return user.IsSuperUser || user.IsInRole("Administrators");
                case SecurityAccessLevel.Edit: return canEdit;
                default: return true;
            }
        }

        private void Write(StringBuilder html, ModuleAction action, bool canEdit, UserInfo user)
        {
            if (!Allowed(action, canEdit, user)) return;
            if (string.IsNullOrEmpty(action.Url) && action.UseActionEvent)
                html.Append("<a class=\"dnnAction\" href=\"" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(this, action.ID.ToString())) + "\">" + HttpUtility.HtmlEncode(action.Title) + "</a> ");
            else if (!string.IsNullOrEmpty(action.Url))
                html.Append("<a class=\"dnnAction\" href=\"" + HttpUtility.HtmlAttributeEncode(action.Url) + "\"" + (action.NewWindow ? " target=\"_blank\"" : "") + ">" + HttpUtility.HtmlEncode(action.Title) + "</a> ");
            else
                html.Append("<span class=\"dnnAction\">" + HttpUtility.HtmlEncode(action.Title) + "</span> ");
            foreach (ModuleAction child in action.Actions) Write(html, child, canEdit, user);
        }
    }
}

namespace DotNetNuke.UI.UserControls
{
    /// <summary>A field label: its text comes from the module's resource file by ResourceKey (or ID).</summary>
    public class LabelControl : Label
    {
        public string ResourceKey { get; set; }
        public string ControlName { get; set; }
        public string Suffix { get; set; }
        public string HelpText { get; set; }
        public string HelpKey { get; set; }

        protected override void Render(HtmlTextWriter writer)
        {
            Control c = Parent;
            while (c != null && !(c is PortalModuleBase)) c = c.Parent;
            string file = c == null ? null : ((PortalModuleBase)c).LocalResourceFile;
            string key = string.IsNullOrEmpty(ResourceKey) ? ID : ResourceKey;
            string text = DotNetNuke.Services.Localization.Localization.GetString(key, file);
            if (text != "") Text = text;
            string help = DotNetNuke.Services.Localization.Localization.GetString(string.IsNullOrEmpty(HelpKey) ? key.Replace(".Text", "") + ".Help" : HelpKey, file);
            if (help != "") ToolTip = help;
            if (string.IsNullOrEmpty(Text)) Text = key;
            Text += Suffix;
            if (!string.IsNullOrEmpty(ControlName) && NamingContainer != null)
            {
                Control target = NamingContainer.FindControl(ControlName);
                if (target != null) AssociatedControlID = ControlName;
            }
            base.Render(writer);
        }
    }

    /// <summary>
    /// The link picker (a page, a file or an address): here a text box of the address. A path of one of the
    /// portal's files (relative to its home folder) is given as "FileID=n", as DNN stores file links.
    /// </summary>
    public class UrlControl : TextBox
    {
        /// <summary>
        /// FileFilter, the Show flags, Required and ModuleID are only stored, and nothing in this
        /// stub reads them. DNN's link picker uses the Show flags to decide which kinds of link and
        /// which options it offers.
        /// </summary>
        public string FileFilter { get; set; }
        public bool ShowTabs { get; set; }
        public bool ShowFiles { get; set; }
        public bool ShowUrls { get; set; }
        public bool ShowNone { get; set; }
        public bool ShowTrack { get; set; }
        public bool ShowLog { get; set; }
        public bool ShowUpLoad { get; set; }
        public bool Required { get; set; }
        public int ModuleID { get; set; }

        /// <summary>The kind of link: F a file, T a page, N none, U an address.</summary>
        public string UrlType
        {
            get
            {
                string url = Url;
                int tabId;
                return url == "" ? "N" : url.StartsWith("FileID=", StringComparison.OrdinalIgnoreCase) ? "F" : int.TryParse(url, out tabId) ? "T" : "U";
            }
            // Setting UrlType is ignored here, unlike DNN's control, where it chooses the kind of
            // link shown. The getter always derives the kind from the current text, so a value set
            // by markup or code is lost.
            set { }
        }

        public string Url
        {
            get
            {
                string text = (Text ?? "").Trim();
                if (text == "" || text.Contains("://") || text.StartsWith("/") || text.StartsWith("~")) return text;
                DotNetNuke.Services.FileSystem.FileInfo file = new DotNetNuke.Services.FileSystem.FileController().GetFile(text, PortalController.GetCurrentPortalSettings().PortalId);
                return file == null ? text : "FileID=" + file.FileId;
            }
            set
            {
                string url = value ?? "";
                int fileId;
                if (url.StartsWith("FileID=", StringComparison.OrdinalIgnoreCase) && int.TryParse(url.Substring(7), out fileId))
                {
                    DotNetNuke.Services.FileSystem.FileInfo file = new DotNetNuke.Services.FileSystem.FileController().GetFileById(fileId, PortalController.GetCurrentPortalSettings().PortalId);
                    Text = file == null ? url : file.Folder + file.FileName;
                }
                else Text = url;
            }
        }
    }

    /// <summary>Two lists: the available items and the assigned ones (ListItems).</summary>
    public class DualListControl : WebControl
    {
        public System.Collections.ArrayList Available { get; set; }
        public System.Collections.ArrayList Assigned { get; set; }
        public string DataTextField { get; set; }
        public string DataValueField { get; set; }

        protected override void Render(HtmlTextWriter writer)
        {
            // Only the two lists are rendered, with no buttons to move items between them. Nothing
            // posted back changes Available or Assigned, while DNN's control lets the user move
            // items and reads the change back.
            foreach (System.Collections.ArrayList list in new[] { Available, Assigned })
            {
                writer.Write("<ul class=\"dnnDualList\">");
                foreach (ListItem item in list ?? new System.Collections.ArrayList()) writer.Write("<li>" + HttpUtility.HtmlEncode(item.Text) + "</li>");
                writer.Write("</ul>");
            }
        }
    }

    /// <summary>The rich text editor: here a multi-line text box of HTML.</summary>
    public class TextEditor : TextBox
    {
        public TextEditor()
        {
            TextMode = TextBoxMode.MultiLine;
            Rows = 10;
        }

        /// <summary>As DNN's: gives the editor's HTML encoded and takes it encoded; the text area posts and shows it as typed.</summary>
        public new string Text
        {
            get { return HttpUtility.HtmlEncode(base.Text); }
            set { base.Text = HttpUtility.HtmlDecode(value); }
        }

        public string HtmlEncode(string text) { return HttpUtility.HtmlEncode(text); }
        /// <summary>
        /// ChooseMode, DefaultMode and ChooseRender are stored but change nothing in this stub.
        /// DNN's editor uses them to offer and pick between its basic and rich modes.
        /// </summary>
        public string ChooseMode { get; set; }
        public string DefaultMode { get; set; }
        public bool ChooseRender { get; set; }
    }
}

namespace DotNetNuke.Security.Permissions.Controls
{
    /// <summary>
    /// A grid of permissions (columns) by role (rows: All Users, Unauthenticated Users and the portal's
    /// roles) with a check box each; a subclass says which permissions there are and which are given,
    /// and UpdatePermissions hands each box's state to UpdatePermission.
    /// </summary>
    public abstract class PermissionsGrid : Control, INamingContainer
    {
        private readonly System.Collections.Generic.List<KeyValuePair> boxes = new System.Collections.Generic.List<KeyValuePair>();

        private class KeyValuePair
        {
            public DotNetNuke.Security.Permissions.PermissionInfo Permission;
            public DotNetNuke.Security.Roles.RoleInfo Role;
            public CheckBox Box;
        }

        public int PortalId { get { return PortalController.GetCurrentPortalSettings().PortalId; } }

        public virtual void GenerateDataGrid() { }

        /// <summary>
        /// The overloads of GetEnabled that take a user, and GetUsers, are never called here,
        /// because the grid has only role rows. DNN's permission grids can also list permissions
        /// given to single users.
        /// </summary>
        protected abstract bool GetEnabled(DotNetNuke.Security.Permissions.PermissionInfo objPerm, DotNetNuke.Security.Roles.RoleInfo role, int column);
        protected abstract bool GetEnabled(DotNetNuke.Security.Permissions.PermissionInfo objPerm, UserInfo user, int column);
        protected abstract bool GetPermission(DotNetNuke.Security.Permissions.PermissionInfo objPerm, DotNetNuke.Security.Roles.RoleInfo role, int column);
        protected abstract System.Collections.ArrayList GetPermissions();
        protected abstract System.Collections.ArrayList GetUsers();
        protected abstract void UpdatePermission(DotNetNuke.Security.Permissions.PermissionInfo permission, int roleId, string roleName, bool allowAccess);

        protected override void CreateChildControls()
        {
            GenerateDataGrid();
            System.Collections.ArrayList roles = new System.Collections.ArrayList
            {
                new DotNetNuke.Security.Roles.RoleInfo { RoleID = -1, RoleName = "All Users" },
                new DotNetNuke.Security.Roles.RoleInfo { RoleID = -3, RoleName = "Unauthenticated Users" }
            };
            roles.AddRange(new DotNetNuke.Security.Roles.RoleController().GetPortalRoles(PortalId));
            System.Collections.ArrayList permissions = GetPermissions();
            Table table = new Table { CssClass = "dnnPermissionsGrid" };
            TableRow header = new TableRow();
            header.Cells.Add(new TableHeaderCell());
            foreach (DotNetNuke.Security.Permissions.PermissionInfo p in permissions) header.Cells.Add(new TableHeaderCell { Text = HttpUtility.HtmlEncode(p.PermissionName) });
            table.Rows.Add(header);
            foreach (DotNetNuke.Security.Roles.RoleInfo role in roles)
            {
                TableRow row = new TableRow();
                row.Cells.Add(new TableCell { Text = HttpUtility.HtmlEncode(role.RoleName) });
                for (int column = 0; column < permissions.Count; column++)
                {
                    DotNetNuke.Security.Permissions.PermissionInfo p = (DotNetNuke.Security.Permissions.PermissionInfo)permissions[column];
                    CheckBox box = new CheckBox { ID = "chk" + (role.RoleID < 0 ? "m" + -role.RoleID : role.RoleID.ToString()) + "_" + column };
                    box.Checked = GetPermission(p, role, column);
                    box.Enabled = GetEnabled(p, role, column);
                    TableCell cell = new TableCell();
                    cell.Controls.Add(box);
                    row.Cells.Add(cell);
                    boxes.Add(new KeyValuePair { Permission = p, Role = role, Box = box });
                }
                table.Rows.Add(row);
            }
            Controls.Add(table);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            EnsureChildControls();
        }

        /// <summary>Hands each box's state to UpdatePermission.</summary>
        public void UpdatePermissions()
        {
            EnsureChildControls();
            foreach (KeyValuePair b in boxes) UpdatePermission(b.Permission, b.Role.RoleID, b.Role.RoleName, b.Box.Checked);
        }
    }
}

namespace DotNetNuke.UI.WebControls
{
    /// <summary>A challenge the visitor types back: the code is shown as text and kept in view state.</summary>
    public class CaptchaControl : WebControl, INamingContainer, IPostBackDataHandler
    {
        private string entered;

        public string Text { get; set; }
        public int CaptchaLength { get; set; }

        private string Code
        {
            get { return (string)ViewState["Code"]; }
            set { ViewState["Code"] = value; }
        }

        /// <summary>True when the text typed in matches the code shown before the post.</summary>
        public bool IsValid
        {
            get { return Code != null && entered != null && string.Equals(entered.Trim(), Code, StringComparison.OrdinalIgnoreCase); }
        }

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            Page.RegisterRequiresPostBack(this);
        }

        public bool LoadPostData(string postDataKey, System.Collections.Specialized.NameValueCollection postCollection)
        {
            entered = postCollection[UniqueID];
            return false;
        }

        public void RaisePostDataChangedEvent() { }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            // CaptchaLength is not used. Random.Next excludes its upper bound, so the code is
            // always a number from 10000 to 99998, five digits. DNN's control makes a code of
            // CaptchaLength characters.
            Code = new Random().Next(10000, 99999).ToString();
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write("<span class=\"dnnCaptcha\"><span class=\"dnnCaptchaCode\">" + Code + "</span> " + Text + " <input type=\"text\" name=\"" + UniqueID + "\" /></span>");
        }
    }
}

namespace DotNetNuke.UI.WebControls
{
    /// <summary>DNN's paging bar: page links of the current page's address with CurrentPage=N.</summary>
    public class PagingControl : WebControl
    {
        public int CurrentPage { get; set; } = 1;
        public int PageSize { get; set; } = 10;
        public int TotalRecords { get; set; }
        public int TabID { get; set; }
        public string QuerystringParams { get; set; }

        protected override void Render(HtmlTextWriter writer)
        {
            int pages = PageSize > 0 ? (TotalRecords + PageSize - 1) / PageSize : 0;
            writer.Write("<div class=\"PagingTable\">");
            // Only the numbered page links are written, one per page, with ceil(TotalRecords /
            // PageSize) pages, for example 3 pages for 25 records of 10. DNN's paging control also
            // offers first, previous, next and last links and a page count. Zero records or a
            // PageSize of 0 give an empty div.
            for (int i = 1; i <= pages; i++)
                writer.Write(i == CurrentPage ? "<span>" + i + "</span> " : "<a href=\"" + HttpUtility.HtmlAttributeEncode(DotNetNuke.Common.Globals.NavigateURL(TabID, "", QuerystringParams, "CurrentPage=" + i)) + "\">" + i + "</a> ");
            writer.Write("</div>");
        }
    }
}

namespace DotNetNuke.Framework
{
    /// <summary>DNN's AJAX helpers: the site renders whole pages (no partial rendering), so AJAX counts as not installed.</summary>
    public class AJAX
    {
        public static bool IsInstalled() { return false; }
        public static void RegisterScriptManager() { }
        public static Control WrapUpdatePanelControl(Control objControl, bool includeProgress) { return objControl; }
    }

    /// <summary>The host's jQuery registration. The stand-in installs no jQuery of its own, so its version is empty.</summary>
    public class jQuery
    {
        public static string Version { get { return ""; } }
        public static bool UseHostedScript { get { return false; } }
        public static bool IsRequested { get { return HttpContext.Current != null && HttpContext.Current.Items["jquery_registered"] != null; } }

        public static void RequestRegistration()
        {
            // Only a per-request flag is set, and no jQuery script is added to the page. With DNN,
            // a requested registration makes the page include jQuery, so pages here must get
            // jQuery some other way.
            if (HttpContext.Current != null) HttpContext.Current.Items["jquery_registered"] = true;
        }
    }
}

namespace DotNetNuke.UI.Containers
{
    /// <summary>The module's title in its container.</summary>
    public class Title : Control
    {
        protected override void Render(HtmlTextWriter writer)
        {
            Control c = Parent;
            while (c != null && !(c is Container)) c = c.Parent;
            if (c != null && ((Container)c).ModuleConfiguration != null)
                writer.Write("<h2 class=\"Head\">" + HttpUtility.HtmlEncode(((Container)c).ModuleConfiguration.ModuleTitle) + "</h2>");
        }
    }
}

namespace DotNetNuke.UI.UserControls
{
    /// <summary>
    /// The heading of a section of a form (its text from ResourceKey in the module's resources, else Text);
    /// with Section set a click on it shows or hides that control, and IsExpanded false hides it at first.
    /// </summary>
    public class SectionHeadControl : Control
    {
        public SectionHeadControl() { IsExpanded = true; }

        public string Text { get; set; }
        public string ResourceKey { get; set; }
        public string Section { get; set; }
        public string CssClass { get; set; }
        public bool IncludeRule { get; set; }
        public bool IsExpanded { get; set; }

        private Control SectionControl
        {
            get { return string.IsNullOrEmpty(Section) || NamingContainer == null ? null : NamingContainer.FindControl(Section); }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Control section = SectionControl;
            if (section != null && !IsExpanded) Page.ClientScript.RegisterStartupScript(GetType(), section.ClientID, "document.getElementById('" + section.ClientID + "').style.display='none';", true);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            string text = Text;
            if (!string.IsNullOrEmpty(ResourceKey))
            {
                Control c = Parent;
                while (c != null && !(c is PortalModuleBase)) c = c.Parent;
                string localized = DotNetNuke.Services.Localization.Localization.GetString(ResourceKey, c == null ? null : ((PortalModuleBase)c).LocalResourceFile);
                if (!string.IsNullOrEmpty(localized)) text = localized;
            }
            Control section = SectionControl;
            string script = section == null ? "" : " onclick=\"var s=document.getElementById('" + section.ClientID + "');s.style.display=s.style.display=='none'?'':'none';\"";
            writer.Write("<h3 class=\"" + (CssClass ?? "Head") + "\"" + script + ">" + HttpUtility.HtmlEncode(text) + "</h3>");
            if (IncludeRule) writer.Write("<hr />");
        }
    }

    /// <summary>A help mark: its text (by HelpKey or ResourceKey from the module's resources) shows on hover.</summary>
    public class HelpButtonControl : Control
    {
        public string HelpKey { get; set; }
        public string ResourceKey { get; set; }
        public string ControlName { get; set; }
        public string HelpText { get; set; }

        protected override void Render(HtmlTextWriter writer)
        {
            Control c = Parent;
            while (c != null && !(c is PortalModuleBase)) c = c.Parent;
            string text = HelpText;
            if (string.IsNullOrEmpty(text))
                text = DotNetNuke.Services.Localization.Localization.GetString(string.IsNullOrEmpty(HelpKey) ? ResourceKey + ".Help" : HelpKey, c == null ? null : ((PortalModuleBase)c).LocalResourceFile);
            if (!string.IsNullOrEmpty(text)) writer.Write("<span class=\"dnnHelp\" title=\"" + HttpUtility.HtmlAttributeEncode(text) + "\">?</span>");
        }
    }
}

namespace DotNetNuke.UI.WebControls
{
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.Reflection;

    /// <summary>
    /// Only Top is defined. DNN's LabelMode also has values for other label placements, such as
    /// left or none, so markup or code naming those would not compile against this stub.
    /// </summary>
    public enum LabelMode { Top }

    /// <summary>Where a property editor puts a property's label.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class LabelModeAttribute : Attribute
    {
        public LabelModeAttribute(LabelMode mode) { Mode = mode; }
        public LabelMode Mode { get; private set; }
    }

    /// <summary>A link button whose text comes from the module's resources by ResourceKey.</summary>
    public class CommandButton : LinkButton
    {
        public string ResourceKey { get; set; }
        public string ImageUrl { get; set; }
        public bool DisplayLink { get; set; }
        /// <summary>
        /// ImageUrl, DisplayLink and DisplayIcon are stored but not rendered: the button always
        /// shows as a text link. DNN's CommandButton can also show an icon from ImageUrl.
        /// </summary>
        public bool DisplayIcon { get; set; }

        protected override void Render(HtmlTextWriter writer)
        {
            if (!string.IsNullOrEmpty(ResourceKey))
            {
                Control c = Parent;
                while (c != null && !(c is PortalModuleBase)) c = c.Parent;
                string text = DotNetNuke.Services.Localization.Localization.GetString(ResourceKey, c == null ? null : ((PortalModuleBase)c).LocalResourceFile);
                if (text != "") Text = text;
            }
            if (string.IsNullOrEmpty(Text)) Text = ID;
            base.Render(writer);
        }
    }

    public class PropertyEditorEventArgs : EventArgs
    {
        public PropertyEditorEventArgs(string name, object newValue, object oldValue) { Name = name; Value = newValue; OldValue = oldValue; }
        public string Name { get; private set; }
        public object Value { get; private set; }
        public object OldValue { get; private set; }
    }

    public delegate void PropertyChangedEventHandler(object sender, PropertyEditorEventArgs e);

    /// <summary>Base of the editors of one property: a text field unless a subclass renders otherwise.</summary>
    public abstract class EditControl : WebControl, IPostBackDataHandler
    {
        public string Name { get; set; }
        public object Value { get; set; }
        public object OldValue { get; set; }
        public string LocalResourceFile { get; set; }
        public object[] CustomAttributes { get; set; }
        public event PropertyChangedEventHandler ValueChanged;

        protected virtual string StringValue
        {
            get { return Convert.ToString(Value); }
            set { Value = value; }
        }

        public virtual bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == StringValue) return false;
            OldValue = Value;
            StringValue = posted;
            return true;
        }

        public virtual void RaisePostDataChangedEvent()
        {
            OnValueChanged(new PropertyEditorEventArgs(Name, Value, OldValue));
        }

        protected virtual void OnValueChanged(PropertyEditorEventArgs e)
        {
            if (ValueChanged != null) ValueChanged(this, e);
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Page != null) Page.RegisterRequiresPostBack(this);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write("<input type=\"text\" name=\"" + UniqueID + "\" id=\"" + ClientID + "\" value=\"" + HttpUtility.HtmlAttributeEncode(StringValue) + "\" />");
        }
    }

    /// <summary>
    /// Edits the public properties of an object (DataSource): a text field, check box or list per
    /// property, or the editor its Editor attribute names. Changed values are written back to the
    /// object when the form is posted, before the page's click events.
    /// </summary>
    public class PropertyEditorControl : WebControl, INamingContainer
    {
        public object DataSource { get; set; }
        public string LocalResourceFile { get; set; }

        public PropertyEditorControl() : base(HtmlTextWriterTag.Div) { }

        public override void DataBind()
        {
            Controls.Clear();
            ChildControlsCreated = true;
            if (DataSource == null) return;
            foreach (PropertyInfo property in DataSource.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!property.CanRead || !property.CanWrite || property.GetIndexParameters().Length > 0) continue;
                BrowsableAttribute browsable = (BrowsableAttribute)Attribute.GetCustomAttribute(property, typeof(BrowsableAttribute));
                if (browsable != null && !browsable.Browsable) continue;
                Control editor = CreateEditor(property);
                if (editor == null) continue;
                string label = DotNetNuke.Services.Localization.Localization.GetString(property.Name + ".Text", LocalResourceFile ?? ParentResourceFile());
                Controls.Add(new LiteralControl("<div class=\"dnnFormItem\"><label for=\"" + ClientID + "_" + property.Name + "\">" + HttpUtility.HtmlEncode(label == "" ? property.Name : label) + "</label> "));
                Controls.Add(editor);
                Controls.Add(new LiteralControl("</div>"));
            }
        }

        private string ParentResourceFile()
        {
            Control c = Parent;
            while (c != null && !(c is PortalModuleBase)) c = c.Parent;
            return c == null ? null : ((PortalModuleBase)c).LocalResourceFile;
        }

        private Control CreateEditor(PropertyInfo property)
        {
            object source = DataSource;
            object value = property.GetValue(source, null);
            Type type = property.PropertyType;
            EditorAttribute editorAttribute = (EditorAttribute)Attribute.GetCustomAttribute(property, typeof(EditorAttribute));
            if (editorAttribute != null)
            {
                Type editorType = System.Web.Compilation.BuildManager.GetType(editorAttribute.EditorTypeName.Split(',')[0].Trim(), false, true);
                if (editorType != null && typeof(EditControl).IsAssignableFrom(editorType))
                {
                    EditControl edit = (EditControl)Activator.CreateInstance(editorType);
                    edit.ID = property.Name;
                    edit.Name = property.Name;
                    edit.Value = value;
                    edit.LocalResourceFile = LocalResourceFile;
                    edit.CustomAttributes = property.GetCustomAttributes(true);
                    edit.ValueChanged += (sender, e) => property.SetValue(source, e.Value, null);
                    return edit;
                }
            }
            if (type == typeof(bool))
            {
                CheckBox box = new CheckBox { ID = property.Name, Checked = (bool)value };
                box.CheckedChanged += (sender, e) => property.SetValue(source, ((CheckBox)sender).Checked, null);
                return box;
            }
            if (type.IsEnum)
            {
                DropDownList list = new DropDownList { ID = property.Name };
                foreach (string name in Enum.GetNames(type)) list.Items.Add(name);
                list.SelectedValue = value.ToString();
                list.SelectedIndexChanged += (sender, e) => property.SetValue(source, Enum.Parse(type, ((DropDownList)sender).SelectedValue), null);
                return list;
            }
            if (type == typeof(string) || type.IsPrimitive || type == typeof(decimal) || type == typeof(DateTime))
            {
                TextBox box = new TextBox { ID = property.Name, Text = Convert.ToString(value) };
                box.TextChanged += (sender, e) => property.SetValue(source, Convert.ChangeType(((TextBox)sender).Text, type), null);
                return box;
            }
            return null;
        }
    }
}

namespace DotNetNuke.Framework
{
    /// <summary>Base of the site's pages: the page's culture, portal and resource file; it answers client API callbacks.</summary>
    public class PageBase : Page
    {
        private string localResourceFile;

        public System.Globalization.CultureInfo PageCulture { get { return System.Threading.Thread.CurrentThread.CurrentCulture; } }
        public PortalSettings PortalSettings { get { return PortalController.GetCurrentPortalSettings(); } }

        /// <summary>App_LocalResources/&lt;page file name&gt;.resx beside the page.</summary>
        public string LocalResourceFile
        {
            get { return localResourceFile ?? (TemplateSourceDirectory + "/App_LocalResources/" + Path.GetFileName(Request.Path) + ".resx"); }
            set { localResourceFile = value; }
        }

        /// <summary>The markup is written without indentation: Mono writes a multi-line text box's text after a line break and the indent, which the browser would post back as part of the text.</summary>
        protected override HtmlTextWriter CreateHtmlTextWriter(TextWriter tw)
        {
            return new HtmlTextWriter(tw, "");
        }

        protected override void OnLoadComplete(EventArgs e)
        {
            base.OnLoadComplete(e);
            if (Request.Form["__DNNCAPISCI"] != null) DotNetNuke.UI.Utilities.ClientAPI.HandleClientAPICallbackEvent(this);
        }

        /// <summary>
        /// Before the page renders, each control with a "resourcekey" attribute gets its text (key.Text),
        /// tooltip (key.ToolTip) or validator message (key.ErrorMessage) from the resource file of the
        /// user control it sits in. A response that a control ended (Response.End, Redirect) gets nothing more:
        /// ASP.NET raises the end again after a catch (Exception) that took it; Mono may leave it pending.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            if ((System.Threading.Thread.CurrentThread.ThreadState & System.Threading.ThreadState.AbortRequested) != 0) return;
            LocalizeControls(this);
            base.Render(writer);
        }

        private static void LocalizeControls(Control control)
        {
            foreach (Control c in control.Controls)
            {
                WebControl wc = c as WebControl;
                string key = wc == null ? null : wc.Attributes["resourcekey"];
                if (!string.IsNullOrEmpty(key))
                {
                    wc.Attributes.Remove("resourcekey");
                    string file = ResourceFile(c);
                    string text = DotNetNuke.Services.Localization.Localization.GetString(key + ".Text", file);
                    System.Reflection.PropertyInfo p = c.GetType().GetProperty("Text");
                    if (text != "" && p != null && p.CanWrite && p.PropertyType == typeof(string)) p.SetValue(c, text, null);
                    string tip = DotNetNuke.Services.Localization.Localization.GetString(key + ".ToolTip", file);
                    if (tip != "") wc.ToolTip = tip;
                    BaseValidator validator = c as BaseValidator;
                    string message = DotNetNuke.Services.Localization.Localization.GetString(key + ".ErrorMessage", file);
                    if (validator != null && message != "") validator.ErrorMessage = message;
                }
                LocalizeControls(c);
            }
        }

        /// <summary>The resource file of the module control or user control a control sits in.</summary>
        private static string ResourceFile(Control c)
        {
            while (c != null && !(c is UserControl)) c = c.Parent;
            if (c == null) return null;
            DotNetNuke.Entities.Modules.PortalModuleBase module = c as DotNetNuke.Entities.Modules.PortalModuleBase;
            if (module != null) return module.LocalResourceFile;
            UserControl uc = (UserControl)c;
            return uc.TemplateSourceDirectory + "/App_LocalResources/" + System.IO.Path.GetFileName(uc.AppRelativeVirtualPath);
        }
    }
}

namespace DotNetNuke.UI.Utilities
{
    /// <summary>A control that answers calls from its page's script (dnn.xmlhttp.doCallBack).</summary>
    public interface IClientAPICallbackEventHandler
    {
        string RaiseClientAPICallbackEvent(string eventArgument);
    }

    /// <summary>The same cache as DotNetNuke.Common.Utilities.DataCache.</summary>
    public class DataCache
    {
        public static object GetCache(string cacheKey) { return DotNetNuke.Common.Utilities.DataCache.GetCache(cacheKey); }
        public static void SetCache(string cacheKey, object objObject) { DotNetNuke.Common.Utilities.DataCache.SetCache(cacheKey, objObject); }
        public static void RemoveCache(string cacheKey) { DotNetNuke.Common.Utilities.DataCache.RemoveCache(cacheKey); }
    }

    /// <summary>
    /// DNN's client API: variables shared with the page's script (the hidden field __dnnVariable, read by
    /// dnn.getVar and written by dnn.setVar in js/dnn.js), script blocks, and callbacks: the script posts
    /// __DNNCAPISCI (the control's ID or client ID) and __DNNCAPISCP (the argument) to the page, and the
    /// answer of the control's RaiseClientAPICallbackEvent is the response.
    /// </summary>
    public class ClientAPI
    {
        public enum ClientFunctionality { DHTML, XML, XSLT, Positioning, XMLJS, XMLHTTP, XMLHTTPJS, SingleCharDelimiters, UseExternalScripts, Motion }
        public enum ClientNamespaceReferences { dnn, dnn_dom, dnn_dom_positioning, dnn_xml, dnn_xmlhttp, dnn_motion }

        private const string VariableField = "__dnnVariable";

        /// <summary>
        /// Every functionality is reported as supported, whatever the browser. DNN's ClientAPI
        /// checks the capabilities of the requesting browser.
        /// </summary>
        public static bool BrowserSupportsFunctionality(ClientFunctionality functionality) { return true; }

        public static void RegisterClientReference(Page page, ClientNamespaceReferences reference)
        {
            // The reference argument is ignored, and js/dnn.js is included once under one key
            // whatever namespace is asked for. DNN's ClientAPI includes the script file of each
            // requested namespace.
            page.ClientScript.RegisterClientScriptInclude(typeof(ClientAPI), "dnn", DotNetNuke.Common.Globals.ApplicationPath + "/js/dnn.js");
        }

        public static void RegisterClientScriptBlock(Page page, string key, string script)
        {
            if (!page.ClientScript.IsClientScriptBlockRegistered(typeof(ClientAPI), key)) page.ClientScript.RegisterClientScriptBlock(typeof(ClientAPI), key, script);
        }

        private static System.Collections.Generic.Dictionary<string, object> Variables(Page page)
        {
            System.Collections.Generic.Dictionary<string, object> vars = (System.Collections.Generic.Dictionary<string, object>)HttpContext.Current.Items[VariableField];
            if (vars != null) return vars;
            string posted = page.Request.Form[VariableField];
            vars = string.IsNullOrEmpty(posted) ? new System.Collections.Generic.Dictionary<string, object>()
                : new System.Web.Script.Serialization.JavaScriptSerializer().Deserialize<System.Collections.Generic.Dictionary<string, object>>(posted);
            HttpContext.Current.Items[VariableField] = vars;
            page.PreRenderComplete += (s, e) => page.ClientScript.RegisterHiddenField(VariableField, new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(vars));
            return vars;
        }

        public static void RegisterClientVariable(Page page, string name, string value, bool overwrite)
        {
            System.Collections.Generic.Dictionary<string, object> vars = Variables(page);
            if (overwrite || !vars.ContainsKey(name)) vars[name] = value;
        }

        public static string GetClientVariable(Page page, string name)
        {
            object value;
            return Variables(page).TryGetValue(name, out value) && value != null ? value.ToString() : "";
        }

        /// <summary>Answers a callback posted to the page, and ends the response.</summary>
        public static void HandleClientAPICallbackEvent(Page page)
        {
            IClientAPICallbackEventHandler handler = null;
            foreach (string id in page.Request.Form["__DNNCAPISCI"].Split(' '))
                if (handler == null && id != "") handler = Find(page, id) as IClientAPICallbackEventHandler;
            HttpResponse response = page.Response;
            response.Clear();
            if (handler == null) response.StatusCode = 404;
            else response.Write(handler.RaiseClientAPICallbackEvent(page.Request.Form["__DNNCAPISCP"] ?? ""));
            response.End();
        }

        private static Control Find(Control parent, string id)
        {
            foreach (Control c in parent.Controls)
            {
                if (c.ID == id || c.ClientID == id) return c;
                Control found = Find(c, id);
                if (found != null) return found;
            }
            return null;
        }
    }
}
