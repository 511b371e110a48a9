// Stand-in for DNN's host pages: Default.aspx shows a page's modules or one module control by its
// key, and the module settings page; Login.aspx signs a seeded user in; Host.aspx (hosts only)
// runs a scheduled task, indexes search, exports or imports a module's content and upgrades a module again.
using System;
using System.Collections;
using System.Data;
using System.Text;
using System.Web;
using System.Web.Compilation;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using DotNetNuke.Data;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security;
using DotNetNuke.Services.Scheduling;
using DotNetNuke.Services.Search;
using DotNetNuke.UI.Skins;

namespace DotNetNuke.Framework
{
    /// <summary>DNN's base of the site's default page: the title, description and keywords modules give it go into its head.</summary>
    public class CDefault : PageBase
    {
        public string Description { get; set; }
        public string KeyWords { get; set; }

        /// <summary>Adds a style sheet link to the head once per id; isFirst puts it before the others.</summary>
        public void AddStyleSheet(string id, string href, bool isFirst)
        {
            if (Header == null || Header.FindControl(id) != null) return;
            HtmlLink link = new HtmlLink { ID = id, Href = href };
            link.Attributes["rel"] = "stylesheet";
            link.Attributes["type"] = "text/css";
            if (isFirst) Header.Controls.AddAt(0, link); else Header.Controls.Add(link);
        }

        public void AddStyleSheet(string id, string href)
        {
            AddStyleSheet(id, href, false);
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Header == null) return;
            if (!string.IsNullOrEmpty(Description)) Header.Controls.Add(new HtmlMeta { Name = "description", Content = Description });
            if (!string.IsNullOrEmpty(KeyWords) && KeyWords.Trim(',', ' ') != "") Header.Controls.Add(new HtmlMeta { Name = "keywords", Content = KeyWords.Trim(',', ' ') });
        }
    }


    /// <summary>Base of the modules' own user controls: the portal of the request.</summary>
    public class UserControlBase : UserControl
    {
        public PortalSettings PortalSettings { get { return PortalController.GetCurrentPortalSettings(); } }
    }

    public class DefaultPage : CDefault
    {
        protected HtmlGenericControl ContentPane;
        protected PlaceHolder MessagePane;
        protected Literal Menu;
        private ModuleSettingsBase settingsControl;
        private TextBox settingsTitle;
        private ModuleInfo settingsModule;
        private System.Collections.Generic.List<System.Tuple<DotNetNuke.Security.Permissions.PermissionInfo, DotNetNuke.Security.Roles.RoleInfo, CheckBox>> permissionBoxes;

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            PortalSettings ps = PortalController.GetCurrentPortalSettings();
            UserInfo user = UserController.GetCurrentUserInfo();
            Title = ps.ActiveTab.TabName;
            Description = ps.ActiveTab.Description;
            KeyWords = ps.ActiveTab.KeyWords;
            Menu.Text = BuildMenu(ps, user);
            if (!DotNetNuke.Security.Permissions.TabPermissionController.CanViewPage(ps.ActiveTab, user)) { Deny(user); return; }
            // the skin objects registered by the modules (controls of no definition) show above the content
            foreach (ModuleControlInfo skinObject in ModuleControlController.GetModuleControls(-1))
                if (skinObject.ControlType == SecurityAccessLevel.SkinObject)
                {
                    Control c = LoadControl("~/" + skinObject.ControlSrc.TrimStart('~', '/'));
                    c.ID = "dnn" + skinObject.ControlKey;
                    Form.Controls.AddAt(Form.Controls.IndexOf(ContentPane), c);
                }
            string ctl = Request.QueryString["ctl"];
            if (string.IsNullOrEmpty(ctl))
            {
                // Every module goes into ContentPane whatever its PaneName says, and no skin is
                // loaded. DNN instead loads the page's skin and puts each module in the pane that
                // its PaneName names.
                foreach (ModuleInfo module in ps.ActiveTab.Modules)
                    if (!module.IsDeleted && ModuleController.CanView(module, user) && Allowed(module.ModuleControl, module, user)) new Pane(ContentPane).InjectModule(module);
            }
            else if (ctl == "Module") ShowSettings(ps, user);
            else if (ctl == "NotAuthorized" || ctl == "NotAuthenticated") Deny(user);
            else if (ctl == "Login") Response.Redirect(DotNetNuke.Common.Globals.ApplicationPath + "/Login.aspx?ReturnUrl=" + HttpUtility.UrlEncode(Request.QueryString["returnurl"] ?? DotNetNuke.Common.Globals.NavigateURL(ps.ActiveTab.TabID)), true);
            else ShowControl(ps, user, ctl);
        }

        protected override void OnPreRender(EventArgs e)
        {
            ClientScript.GetPostBackEventReference(this, "");
            base.OnPreRender(e);
        }

        private static string BuildMenu(PortalSettings ps, UserInfo user)
        {
            StringBuilder menu = new StringBuilder("<ul class=\"dnnMenu\">");
            foreach (TabInfo tab in TabController.GetPortalTabs(ps.PortalId, -1, false, "", false, false, false, true, false))
                menu.Append("<li><a href=\"" + DotNetNuke.Common.Globals.NavigateURL(tab.TabID) + "\">" + HttpUtility.HtmlEncode(tab.TabName) + "</a></li>");
            menu.Append("</ul><div class=\"dnnUser\">");
            if (user.UserID < 0) menu.Append("<a href=\"" + DotNetNuke.Common.Globals.ApplicationPath + "/Login.aspx?ReturnUrl=" + HttpUtility.UrlEncode(HttpContext.Current.Request.RawUrl) + "\">Login</a>");
            else menu.Append(HttpUtility.HtmlEncode(user.Username) + " <a href=\"" + DotNetNuke.Common.Globals.ApplicationPath + "/Login.aspx?logoff=true\">Logout</a>");
            if (user.IsSuperUser) menu.Append(" <a href=\"" + DotNetNuke.Common.Globals.ApplicationPath + "/Host.aspx\">Host</a>");
            return menu.Append("</div>").ToString();
        }

        private static bool Allowed(ModuleControlInfo control, ModuleInfo module, UserInfo user)
        {
            switch (control.ControlType)
            {
                case SecurityAccessLevel.Host: return user.IsSuperUser;
                case SecurityAccessLevel.Admin: return user.IsSuperUser || user.IsInRole("Administrators");
                case SecurityAccessLevel.Edit: return ModuleController.CanEdit(module, user);
                case SecurityAccessLevel.Anonymous: return true;
                default: return ModuleController.CanView(module, user);
            }
        }

        private void Deny(UserInfo user)
        {
            if (user.UserID < 0) Response.Redirect(DotNetNuke.Common.Globals.ApplicationPath + "/Login.aspx?ReturnUrl=" + HttpUtility.UrlEncode(Request.RawUrl), true);
            Response.StatusCode = 403;
            ContentPane.Controls.Add(new LiteralControl("<div class=\"NormalRed\">Access denied.</div>"));
        }

        /// <summary>One control of a module, by its key (ctl) and the module id (mid).</summary>
        private void ShowControl(PortalSettings ps, UserInfo user, string key)
        {
            int mid;
            ModuleInfo module = int.TryParse(Request.QueryString["mid"] ?? Request.QueryString["moduleid"], out mid) ? new ModuleController().GetModule(mid, ps.ActiveTab.TabID) : null;
            // a module's control asked for on another page (an edit link from a view page) shows the module of its own page
            if (module == null && mid > 0) module = new ModuleController().GetModule(mid, -1);
            ModuleControlInfo control = module == null ? null : ModuleControlInfo.GetModuleControlByControlKey(key, module.ModuleDefID);
            if (control == null)
            {
                Response.StatusCode = 404;
                ContentPane.Controls.Add(new LiteralControl("<div class=\"NormalRed\">No such module control.</div>"));
                return;
            }
            if (!Allowed(control, module, user)) { Deny(user); return; }
            foreach (ModuleInfo m in ps.ActiveTab.Modules) if (m.ModuleID == module.ModuleID) module = m;
            module.ModuleControl = control;
            new Pane(ContentPane).InjectModule(module, control);
        }

        /// <summary>The module settings page: its title and the module's own Settings control.</summary>
        private void ShowSettings(PortalSettings ps, UserInfo user)
        {
            int mid;
            settingsModule = int.TryParse(Request.QueryString["ModuleId"], out mid) ? new ModuleController().GetModule(mid, ps.ActiveTab.TabID) : null;
            if (settingsModule == null || !ModuleController.CanEdit(settingsModule, user)) { Deny(user); return; }
            ContentPane.Controls.Add(new LiteralControl("<h2>Module Settings</h2><label>Title</label> "));
            settingsTitle = new TextBox { ID = "ModuleTitle" };
            ContentPane.Controls.Add(settingsTitle);
            if (!IsPostBack) settingsTitle.Text = settingsModule.ModuleTitle;
            // the module's rights by role: view and edit, and the permissions of its definition
            permissionBoxes = new System.Collections.Generic.List<System.Tuple<DotNetNuke.Security.Permissions.PermissionInfo, DotNetNuke.Security.Roles.RoleInfo, CheckBox>>();
            foreach (DotNetNuke.Security.Permissions.PermissionInfo permission in new DotNetNuke.Security.Permissions.PermissionController().GetPermissionsByModuleDefID(settingsModule.ModuleDefID))
            {
                ContentPane.Controls.Add(new LiteralControl("<div class=\"dnnPermission\"><label>" + HttpUtility.HtmlEncode(permission.PermissionName) + "</label> "));
                foreach (DotNetNuke.Security.Roles.RoleInfo role in new DotNetNuke.Security.Roles.RoleController().GetPortalRoles(ps.PortalId))
                {
                    CheckBox box = new CheckBox { ID = "Permission" + permission.PermissionKey + "_" + role.RoleID, Text = role.RoleName };
                    if (!IsPostBack)
                        foreach (DotNetNuke.Security.Permissions.ModulePermissionInfo granted in settingsModule.ModulePermissions)
                            if (granted.PermissionKey == permission.PermissionKey && granted.UserID < 0 && granted.AllowAccess && granted.RoleID == role.RoleID) box.Checked = true;
                    ContentPane.Controls.Add(box);
                    permissionBoxes.Add(System.Tuple.Create(permission, role, box));
                }
                ContentPane.Controls.Add(new LiteralControl("</div>"));
            }
            ModuleControlInfo control = ModuleControlInfo.GetModuleControlByControlKey("Settings", settingsModule.ModuleDefID);
            if (control != null)
            {
                settingsControl = (ModuleSettingsBase)LoadControl("~/" + control.ControlSrc.TrimStart('~', '/'));
                settingsControl.ID = "ModuleSettings";
                settingsControl.ModuleConfiguration = settingsModule;
                ContentPane.Controls.Add(settingsControl);
            }
            LinkButton update = new LinkButton { ID = "cmdUpdate", Text = "Update" };
            update.Click += UpdateSettings;
            ContentPane.Controls.Add(update);
            ContentPane.Controls.Add(new LiteralControl(" <a href=\"" + DotNetNuke.Common.Globals.NavigateURL(ps.ActiveTab.TabID) + "\">Cancel</a>"));
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (settingsControl != null && !IsPostBack) settingsControl.LoadSettings();
        }

        private void UpdateSettings(object sender, EventArgs e)
        {
            settingsModule.ModuleTitle = settingsTitle.Text;
            DotNetNuke.Security.Permissions.ModulePermissionCollection granted = new DotNetNuke.Security.Permissions.ModulePermissionCollection();
            foreach (DotNetNuke.Security.Permissions.ModulePermissionInfo p in settingsModule.ModulePermissions)
                if (p.UserID >= 0 || !permissionBoxes.Exists(b => b.Item1.PermissionKey == p.PermissionKey)) granted.Add(p);
            foreach (System.Tuple<DotNetNuke.Security.Permissions.PermissionInfo, DotNetNuke.Security.Roles.RoleInfo, CheckBox> box in permissionBoxes)
                if (box.Item3.Checked)
                    granted.Add(new DotNetNuke.Security.Permissions.ModulePermissionInfo { ModuleID = settingsModule.ModuleID, PermissionID = box.Item1.PermissionID, PermissionCode = box.Item1.PermissionCode,
                        PermissionKey = box.Item1.PermissionKey, PermissionName = box.Item1.PermissionName, RoleID = box.Item2.RoleID, RoleName = box.Item2.RoleName, AllowAccess = true });
            settingsModule.ModulePermissions = granted;
            new ModuleController().UpdateModule(settingsModule);
            if (settingsControl != null) settingsControl.UpdateSettings();
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(settingsModule.TabID), true);
        }
    }

    public class LoginPage : Page
    {
        protected TextBox txtUsername;
        protected TextBox txtPassword;
        protected Label lblMessage;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (Request.QueryString["logoff"] != null)
            {
                FormsAuthentication.SignOut();
                Response.Redirect(DotNetNuke.Common.Globals.ApplicationPath + "/Default.aspx", true);
            }
        }

        protected void cmdLogin_Click(object sender, EventArgs e)
        {
            if (!UserController.ValidateUser(txtUsername.Text.Trim(), txtPassword.Text))
            {
                lblMessage.Text = "Login failed.";
                return;
            }
            FormsAuthentication.SetAuthCookie(txtUsername.Text.Trim(), false);
            string back = Request.QueryString["ReturnUrl"];
            Response.Redirect(string.IsNullOrEmpty(back) || !back.StartsWith("/") ? DotNetNuke.Common.Globals.ApplicationPath + "/Default.aspx" : back, true);
        }
    }

    public class HostPage : PageBase
    {
        protected Repeater rptSchedule;
        protected Literal litHistory;
        protected GridView grdSearch;
        protected DropDownList ddlModules;
        protected TextBox txtContent;
        protected Label lblMessage;
        protected Repeater rptUpgrade;

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            if (!UserController.GetCurrentUserInfo().IsSuperUser)
                Response.Redirect(DotNetNuke.Common.Globals.ApplicationPath + "/Login.aspx?ReturnUrl=" + HttpUtility.UrlEncode(Request.RawUrl), true);
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            if (IsPostBack) return;
            rptSchedule.DataSource = Db.Table("SELECT ScheduleID, TypeFullName, FriendlyName FROM {q}Schedule ORDER BY ScheduleID");
            rptSchedule.DataBind();
            BindSearch();
            foreach (ModuleInfo m in new ModuleController().GetAllTabsModules(0, false))
                if (Portable(m) != null) ddlModules.Items.Add(new ListItem(m.ModuleTitle + " (" + m.ModuleID + ")", m.ModuleID.ToString()));
            DataTable upgradeable = Db.Table("SELECT DesktopModuleID, ModuleName, Version, BusinessControllerClass FROM {q}DesktopModules ORDER BY ModuleName");
            foreach (DataRow row in upgradeable.Select())
                if (Upgradeable(row["BusinessControllerClass"] as string) == null) row.Delete();
            upgradeable.AcceptChanges();
            rptUpgrade.DataSource = upgradeable;
            rptUpgrade.DataBind();
        }

        private static IUpgradeable Upgradeable(string type)
        {
            try { return string.IsNullOrEmpty(type) ? null : Activator.CreateInstance(BuildManager.GetType(type, true, true)) as IUpgradeable; } catch (Exception) { return null; }
        }

        /// <summary>Upgrades a module again, as DNN does when its package is installed anew: its IUpgradeable is called with its version.</summary>
        protected void rptUpgrade_ItemCommand(object source, RepeaterCommandEventArgs e)
        {
            DataTable module = Db.Table("SELECT ModuleName, Version, BusinessControllerClass FROM {q}DesktopModules WHERE DesktopModuleID = ?", int.Parse((string)e.CommandArgument));
            string result = Upgradeable(module.Rows[0]["BusinessControllerClass"] as string).UpgradeModule((string)module.Rows[0]["Version"]);
            lblMessage.Text = "Upgraded " + HttpUtility.HtmlEncode((string)module.Rows[0]["ModuleName"]) + ": " + HttpUtility.HtmlEncode(result);
        }

        private void BindSearch()
        {
            grdSearch.DataSource = Db.Table("SELECT ModuleId, Title, Description, Author, PubDate, SearchKey, Guid FROM {q}SearchItem ORDER BY ModuleId, SearchItemID");
            grdSearch.DataBind();
        }

        private static object Controller(ModuleInfo module)
        {
            string type = module.DesktopModule.BusinessControllerClass;
            return string.IsNullOrEmpty(type) ? null : Activator.CreateInstance(BuildManager.GetType(type, true, true));
        }

        private static IPortable Portable(ModuleInfo module)
        {
            try { return Controller(module) as IPortable; } catch (Exception) { return null; }
        }

        /// <summary>Runs one scheduled task now and keeps its history.</summary>
        protected void rptSchedule_ItemCommand(object source, RepeaterCommandEventArgs e)
        {
            int scheduleId = int.Parse((string)e.CommandArgument);
            ScheduleItem item = DotNetNuke.Common.Utilities.CBO.FillObject<ScheduleItem>(Db.Reader("SELECT * FROM {q}Schedule WHERE ScheduleID = ?", scheduleId));
            ScheduleHistoryItem history = RunTask(item);
            litHistory.Text = "<div class=\"scheduleHistory\"><strong>" + HttpUtility.HtmlEncode(item.TypeFullName) + "</strong> Succeeded: " + history.Succeeded +
                "<div>" + history.LogNotes + "</div></div>";
        }

        public static ScheduleHistoryItem RunTask(ScheduleItem item)
        {
            ScheduleHistoryItem history = new ScheduleHistoryItem(item) { StartDate = DateTime.Now };
            try
            {
                Type type = BuildManager.GetType(item.TypeFullName.Split(',')[0].Trim(), true, true);
                SchedulerClient client = type.GetConstructor(new[] { typeof(ScheduleHistoryItem) }) != null
                    ? (SchedulerClient)Activator.CreateInstance(type, history)
                    : (SchedulerClient)Activator.CreateInstance(type);
                client.ScheduleHistoryItem = history;
                client.DoWork();
            }
            catch (Exception ex)
            {
                history.Succeeded = false;
                history.AddLogNote("Error: " + HttpUtility.HtmlEncode(ex.Message));
                DotNetNuke.Services.Exceptions.Exceptions.LogException(ex);
            }
            history.EndDate = DateTime.Now;
            Db.Execute("INSERT INTO {q}ScheduleHistory (ScheduleID, StartDate, EndDate, Succeeded, LogNotes) VALUES (?, ?, ?, ?, ?)",
                item.ScheduleID, history.StartDate, history.EndDate, history.Succeeded, history.LogNotes);
            return history;
        }

        /// <summary>Asks every searchable module for its items and stores them in the search index.</summary>
        protected void cmdIndex_Click(object sender, EventArgs e)
        {
            IndexSearch(0);
            BindSearch();
        }

        public static void IndexSearch(int portalId)
        {
            foreach (ModuleInfo module in new ModuleController().GetAllTabsModules(portalId, false))
            {
                ISearchable searchable;
                try { searchable = Controller(module) as ISearchable; } catch (Exception ex) { DotNetNuke.Services.Exceptions.Exceptions.LogException(ex); continue; }
                if (searchable == null) continue;
                // The items are stored only as rows of SearchItem, with no word index. DNN's
                // search data store also splits the content into words and indexes them, and that
                // word index is what its search queries use.
                SearchItemInfoCollection items = searchable.GetSearchItems(module);
                if (items == null) continue;
                DataProvider.Instance().DeleteSearchItems(module.ModuleID);
                foreach (SearchItemInfo item in items)
                    Db.Execute("INSERT INTO {q}SearchItem (ModuleId, Title, Description, Author, PubDate, SearchKey, Guid, ImageFileId, Content) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)",
                        item.ModuleId, item.Title, item.Description, item.Author, item.PubDate, item.SearchKey, item.GUID, item.ImageFileId, item.Content);
            }
        }

        protected void cmdExport_Click(object sender, EventArgs e)
        {
            ModuleInfo module = new ModuleController().GetModule(int.Parse(ddlModules.SelectedValue), -1);
            txtContent.Text = Portable(module).ExportModule(module.ModuleID);
            lblMessage.Text = "Exported.";
        }

        protected void cmdImport_Click(object sender, EventArgs e)
        {
            ModuleInfo module = new ModuleController().GetModule(int.Parse(ddlModules.SelectedValue), -1);
            Portable(module).ImportModule(module.ModuleID, txtContent.Text, module.DesktopModule.Version, UserController.GetCurrentUserInfo().UserID);
            lblMessage.Text = "Imported.";
        }
    }
}
