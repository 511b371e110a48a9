// Stand-in for DNN's modules: definitions, controls, instances on pages, settings, permissions,
// actions and the interfaces the host calls on a module's business controller.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Web;
using System.Web.UI;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Data;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security;
using DotNetNuke.Services.Search;

namespace DotNetNuke.Entities.Modules
{
    public interface IActionable { ModuleActionCollection ModuleActions { get; } }

    public interface ISearchable { SearchItemInfoCollection GetSearchItems(ModuleInfo modInfo); }

    public interface IPortable
    {
        string ExportModule(int moduleID);
        void ImportModule(int moduleID, string content, string version, int userID);
    }

    public interface IUpgradeable { string UpgradeModule(string version); }

    /// <summary>An info class that fills itself from a data row (CBO calls Fill instead of setting properties).</summary>
    public interface IHydratable
    {
        int KeyID { get; set; }
        void Fill(IDataReader dr);
    }
    public enum VisibilityState { Maximized, Minimized, None }

    public class DesktopModuleInfo
    {
        public int DesktopModuleID { get; set; }
        public string ModuleName { get; set; }
        public string FolderName { get; set; }
        public string FriendlyName { get; set; }
        public string Description { get; set; }
        public string Version { get; set; }
        public string BusinessControllerClass { get; set; }
    }

    public class DesktopModuleController
    {
        public DesktopModuleInfo GetDesktopModuleByModuleName(string moduleName)
        {
            return CBO.FillObject<DesktopModuleInfo>(Db.Reader("SELECT * FROM {q}DesktopModules WHERE ModuleName = ?", moduleName));
        }

        public ArrayList GetDesktopModules()
        {
            return CBO.FillCollection(Db.Reader("SELECT * FROM {q}DesktopModules ORDER BY FriendlyName"), typeof(DesktopModuleInfo));
        }

        public DesktopModuleInfo GetDesktopModule(int desktopModuleId)
        {
            return CBO.FillObject<DesktopModuleInfo>(Db.Reader("SELECT * FROM {q}DesktopModules WHERE DesktopModuleID = ?", desktopModuleId));
        }
    }

    public class ModuleControlInfo
    {
        public int ModuleControlID { get; set; }
        public int ModuleDefID { get; set; }
        public string ControlKey { get; set; }
        public string ControlTitle { get; set; }
        public string ControlSrc { get; set; }
        public SecurityAccessLevel ControlType { get; set; }
        public string IconFile { get; set; }
        public string HelpURL { get; set; }
        public bool SupportsPartialRendering { get; set; }
        public int ViewOrder { get; set; }

        /// <summary>The control of a definition with the given key ("" or null for the view).</summary>
        public static ModuleControlInfo GetModuleControlByControlKey(string controlKey, int moduleDefId)
        {
            return CBO.FillObject<ModuleControlInfo>(Db.Reader(
                "SELECT * FROM {q}ModuleControls WHERE ModuleDefID = ? AND IFNULL(ControlKey, '') = ?", moduleDefId, controlKey ?? ""));
        }
    }

    /// <summary>The controls of the module definitions (ModuleDefID -1: skin objects).</summary>
    public class ModuleControlController
    {
        public static ArrayList GetModuleControls(int moduleDefId)
        {
            return CBO.FillCollection(Db.Reader("SELECT * FROM {q}ModuleControls WHERE IFNULL(ModuleDefID, -1) = ? ORDER BY ModuleControlID", moduleDefId), typeof(ModuleControlInfo));
        }

        public static ArrayList GetModuleControlsByKey(string controlKey, int moduleDefId)
        {
            return CBO.FillCollection(Db.Reader("SELECT * FROM {q}ModuleControls WHERE IFNULL(ModuleDefID, -1) = ? AND IFNULL(ControlKey, '') = ? ORDER BY ModuleControlID",
                moduleDefId, controlKey ?? ""), typeof(ModuleControlInfo));
        }

        public static ModuleControlInfo GetModuleControlByKeyAndSrc(int moduleDefId, string controlKey, string controlSrc)
        {
            return CBO.FillObject<ModuleControlInfo>(Db.Reader("SELECT * FROM {q}ModuleControls WHERE IFNULL(ModuleDefID, -1) = ? AND IFNULL(ControlKey, '') = ? AND ControlSrc = ?",
                moduleDefId, controlKey ?? "", controlSrc));
        }

        public static int AddModuleControl(ModuleControlInfo control)
        {
            control.ModuleControlID = Db.Insert("INSERT INTO {q}ModuleControls (ModuleDefID, ControlKey, ControlTitle, ControlSrc, ControlType, IconFile, HelpURL, SupportsPartialRendering) VALUES (?, ?, ?, ?, ?, ?, ?, ?)",
                control.ModuleDefID, control.ControlKey, control.ControlTitle, control.ControlSrc, (int)control.ControlType, control.IconFile, control.HelpURL, control.SupportsPartialRendering);
            return control.ModuleControlID;
        }
    }

    public class ModuleInfo
    {
        private ModuleControlInfo moduleControl;
        private DesktopModuleInfo desktopModule;
        private DotNetNuke.Security.Permissions.ModulePermissionCollection modulePermissions;

        public ModuleInfo()
        {
            ModuleID = -1; TabID = -1; TabModuleID = -1; PortalID = 0;
            StartDate = Null.NullDate; EndDate = Null.NullDate;
            PaneName = "ContentPane"; ContainerSrc = "";
        }

        public int ModuleID { get; set; }
        public int TabID { get; set; }
        public int TabModuleID { get; set; }
        public int PortalID { get; set; }
        public int ModuleDefID { get; set; }
        public int DesktopModuleID { get; set; }
        public string ModuleTitle { get; set; }
        public string PaneName { get; set; }
        public int ModuleOrder { get; set; }
        public bool IsDeleted { get; set; }
        public bool AllTabs { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public string ContainerSrc { get; set; }
        public string ContainerPath { get; set; }
        public string FriendlyName { get; set; }
        public int ModuleControlId { get; set; }
        public string Alignment { get; set; }
        public int CacheTime { get; set; }
        public bool DisplayTitle { get; set; }
        public bool DisplayPrint { get; set; }
        public bool DisplaySyndicate { get; set; }
        public bool InheritViewPermissions { get; set; }
        public VisibilityState Visibility { get; set; }
        /// <summary>The name of the module's desktop module.</summary>
        public string ModuleName { get { return DesktopModule.ModuleName; } }

        /// <summary>The module's permissions, read when first asked for; UpdateModule saves them once read or set.</summary>
        public DotNetNuke.Security.Permissions.ModulePermissionCollection ModulePermissions
        {
            get { return modulePermissions ?? (modulePermissions = ModuleID < 0 ? new DotNetNuke.Security.Permissions.ModulePermissionCollection() : new DotNetNuke.Security.Permissions.ModulePermissionController().GetModulePermissionsCollectionByModuleID(ModuleID, TabID)); }
            set { modulePermissions = value; }
        }

        internal bool HasModulePermissions { get { return modulePermissions != null; } }

        /// <summary>A new module of the portal with DNN's defaults.</summary>
        public void Initialize(int portalId)
        {
            PortalID = portalId; ModuleID = -1; TabModuleID = -1; ModuleDefID = -1; ModuleTitle = ""; PaneName = "ContentPane"; ModuleOrder = -1;
            Alignment = ""; CacheTime = 0; Visibility = VisibilityState.Maximized; AllTabs = false; InheritViewPermissions = true;
        }

        /// <summary>The control shown (the definition's view control unless another is chosen).</summary>
        public ModuleControlInfo ModuleControl
        {
            get { return moduleControl ?? (moduleControl = ModuleControlInfo.GetModuleControlByControlKey("", ModuleDefID) ?? new ModuleControlInfo()); }
            set { moduleControl = value; }
        }

        public DesktopModuleInfo DesktopModule
        {
            get { return desktopModule ?? (desktopModule = CBO.FillObject<DesktopModuleInfo>(Db.Reader("SELECT * FROM {q}DesktopModules WHERE DesktopModuleID = ?", DesktopModuleID)) ?? new DesktopModuleInfo()); }
            set { desktopModule = value; }
        }

        public string BusinessControllerClass { get { return DesktopModule.BusinessControllerClass; } }

        /// <summary>The source of the definition's view control.</summary>
        public string ControlSrc
        {
            get { ModuleControlInfo view = ModuleControlInfo.GetModuleControlByControlKey("", ModuleDefID); return view == null ? "" : view.ControlSrc; }
        }

        /// <summary>The roles that may edit the module (";role;role;"): the administrators and the roles given EDIT on it.</summary>
        public string AuthorizedEditRoles
        {
            get
            {
                string roles = ";Administrators;";
                foreach (DataRow r in Db.Table("SELECT r.RoleName FROM {q}ModulePermission p JOIN {q}Roles r ON r.RoleID = p.RoleID WHERE p.ModuleID = ? AND p.PermissionKey = 'EDIT'", ModuleID).Rows)
                    roles += r[0] + ";";
                return roles;
            }
        }

        public ModuleInfo Clone()
        {
            ModuleInfo copy = (ModuleInfo)MemberwiseClone();
            copy.modulePermissions = null;
            return copy;
        }
    }

    public class ModuleController
    {
        private const string Select =
            "SELECT tm.TabModuleID, tm.TabID, m.ModuleID, m.PortalID, m.ModuleDefID, md.DesktopModuleID, tm.ModuleTitle, tm.PaneName, tm.ModuleOrder, " +
            "(tm.IsDeleted OR m.IsDeleted) AS IsDeleted, m.AllTabs, IFNULL(tm.ContainerSrc, '') AS ContainerSrc, md.FriendlyName " +
            "FROM {q}TabModules tm JOIN {q}Modules m ON m.ModuleID = tm.ModuleID JOIN {q}ModuleDefinitions md ON md.ModuleDefID = m.ModuleDefID ";

        public ModuleInfo GetModule(int moduleId, int tabId)
        {
            ModuleInfo m = CBO.FillObject<ModuleInfo>(Db.Reader(Select + "WHERE m.ModuleID = ? AND tm.TabID = ?", moduleId, tabId));
            return m ?? (tabId == -1 ? CBO.FillObject<ModuleInfo>(Db.Reader(Select + "WHERE m.ModuleID = ? ORDER BY tm.TabModuleID", moduleId)) : null);
        }

        public ModuleInfo GetModule(int moduleId, int tabId, bool ignoreCache)
        {
            // The ignoreCache argument is not read. This stub keeps no module cache, so every call
            // goes to the database. DNN reads past its cache only when ignoreCache is true.
            return GetModule(moduleId, tabId);
        }

        /// <summary>The page's modules in pane order (deleted ones included, marked IsDeleted).</summary>
        public ArrayList GetPortalTabModules(int portalId, int tabId)
        {
            return CBO.FillCollection(Db.Reader(Select + "WHERE tm.TabID = ? ORDER BY tm.PaneName, tm.ModuleOrder, tm.TabModuleID", tabId), typeof(ModuleInfo));
        }

        /// <summary>Every module of the portal, one row per module.</summary>
        public ArrayList GetModules(int portalId)
        {
            return CBO.FillCollection(Db.Reader(Select + "WHERE m.PortalID = ? AND tm.TabModuleID = (SELECT MIN(t2.TabModuleID) FROM {q}TabModules t2 WHERE t2.ModuleID = m.ModuleID) ORDER BY m.ModuleID", portalId), typeof(ModuleInfo));
        }

        public Dictionary<int, ModuleInfo> GetTabModules(int tabId)
        {
            Dictionary<int, ModuleInfo> mods = new Dictionary<int, ModuleInfo>();
            foreach (ModuleInfo m in GetPortalTabModules(0, tabId)) mods[m.ModuleID] = m;
            return mods;
        }

        /// <summary>Every module instance on the portal's pages; allTabs false leaves out deleted ones.</summary>
        public ArrayList GetAllTabsModules(int portalId, bool allTabs)
        {
            return CBO.FillCollection(Db.Reader(Select + "WHERE m.PortalID = ? AND (? OR NOT (tm.IsDeleted OR m.IsDeleted)) ORDER BY tm.TabID, tm.ModuleOrder", portalId, allTabs), typeof(ModuleInfo));
        }

        /// <summary>The portal's module instances, one per module (its first page).</summary>
        public ArrayList GetModulesByDefinition(int portalId, string friendlyName)
        {
            return CBO.FillCollection(Db.Reader(Select + "WHERE m.PortalID = ? AND md.FriendlyName = ? AND NOT (tm.IsDeleted OR m.IsDeleted) ORDER BY tm.TabModuleID", portalId, friendlyName), typeof(ModuleInfo));
        }

        public ModuleInfo GetModuleByDefinition(int portalId, string friendlyName)
        {
            ArrayList mods = GetModulesByDefinition(portalId, friendlyName);
            return mods.Count > 0 ? (ModuleInfo)mods[0] : null;
        }

        /// <summary>Moves a module into a pane at an order; -1 puts it last.</summary>
        public void UpdateModuleOrder(int tabId, int moduleId, int moduleOrder, string paneName)
        {
            if (moduleOrder == -1)
                moduleOrder = Convert.ToInt32(Db.Scalar("SELECT IFNULL(MAX(ModuleOrder), 0) + 2 FROM {q}TabModules WHERE TabID = ? AND PaneName = ?", tabId, paneName));
            Db.Execute("UPDATE {q}TabModules SET ModuleOrder = ?, PaneName = ? WHERE TabID = ? AND ModuleID = ?", moduleOrder, paneName, tabId, moduleId);
        }

        public int AddModule(ModuleInfo module)
        {
            if (module.ModuleID < 0)
                module.ModuleID = Db.Insert("INSERT INTO {q}Modules (ModuleDefID, PortalID, AllTabs, IsDeleted) VALUES (?, ?, 0, 0)", module.ModuleDefID, module.PortalID);
            module.TabModuleID = Db.Insert("INSERT INTO {q}TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder, ContainerSrc, IsDeleted) VALUES (?, ?, ?, ?, ?, ?, 0)",
                module.TabID, module.ModuleID, module.ModuleTitle, module.PaneName, module.ModuleOrder, module.ContainerSrc);
            return module.ModuleID;
        }

        public void UpdateModule(ModuleInfo module)
        {
            // Only the title, and the permissions once they have been read or set, are written
            // here. DNN's UpdateModule also saves the module's other settable fields, such as its
            // container, cache time and display options.
            Db.Execute("UPDATE {q}TabModules SET ModuleTitle = ? WHERE TabModuleID = ?", module.ModuleTitle, module.TabModuleID);
            if (module.HasModulePermissions) new DotNetNuke.Security.Permissions.ModulePermissionController().SaveModulePermissions(module.ModuleID, module.ModulePermissions);
        }

        /// <summary>Deletes the module with its instances on pages, its settings and its permissions.</summary>
        public void DeleteModule(int moduleId)
        {
            foreach (DataRow r in Db.Table("SELECT TabModuleID FROM {q}TabModules WHERE ModuleID = ?", moduleId).Rows)
                DeleteTabModuleSettings(Convert.ToInt32(r[0]));
            Db.Execute("DELETE FROM {q}TabModules WHERE ModuleID = ?", moduleId);
            DeleteModuleSettings(moduleId);
            Db.Execute("DELETE FROM {q}ModulePermission WHERE ModuleID = ?", moduleId);
            Db.Execute("DELETE FROM {q}Modules WHERE ModuleID = ?", moduleId);
        }

        public void DeleteTabModule(int tabId, int moduleId)
        {
            Db.Execute("UPDATE {q}TabModules SET IsDeleted = 1 WHERE TabID = ? AND ModuleID = ?", tabId, moduleId);
        }

        public Hashtable GetModuleSettings(int moduleId)
        {
            Hashtable settings = new Hashtable();
            foreach (DataRow r in Db.Table("SELECT SettingName, SettingValue FROM {q}ModuleSettings WHERE ModuleID = ?", moduleId).Rows)
                settings[r["SettingName"].ToString()] = r["SettingValue"].ToString();
            return settings;
        }

        public Hashtable GetTabModuleSettings(int tabModuleId)
        {
            Hashtable settings = new Hashtable();
            foreach (DataRow r in Db.Table("SELECT SettingName, SettingValue FROM {q}TabModuleSettings WHERE TabModuleID = ?", tabModuleId).Rows)
                settings[r["SettingName"].ToString()] = r["SettingValue"].ToString();
            return settings;
        }

        public void UpdateModuleSetting(int moduleId, string settingName, string settingValue)
        {
            Db.Execute("REPLACE INTO {q}ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (?, ?, ?)", moduleId, settingName, settingValue);
        }

        public void UpdateTabModuleSetting(int tabModuleId, string settingName, string settingValue)
        {
            Db.Execute("REPLACE INTO {q}TabModuleSettings (TabModuleID, SettingName, SettingValue) VALUES (?, ?, ?)", tabModuleId, settingName, settingValue);
        }

        public void DeleteModuleSetting(int moduleId, string settingName)
        {
            Db.Execute("DELETE FROM {q}ModuleSettings WHERE ModuleID = ? AND SettingName = ?", moduleId, settingName);
        }

        public void DeleteModuleSettings(int moduleId)
        {
            Db.Execute("DELETE FROM {q}ModuleSettings WHERE ModuleID = ?", moduleId);
        }

        public void DeleteTabModuleSettings(int tabModuleId)
        {
            Db.Execute("DELETE FROM {q}TabModuleSettings WHERE TabModuleID = ?", tabModuleId);
        }

        public void CopyTabModuleSettings(ModuleInfo fromModule, ModuleInfo toModule)
        {
            foreach (DictionaryEntry e in GetTabModuleSettings(fromModule.TabModuleID))
                UpdateTabModuleSetting(toModule.TabModuleID, e.Key.ToString(), e.Value.ToString());
        }

        /// <summary>Whether the user may edit the module: host, administrators, or a role given EDIT on it or on its page (the page's Edit right, to a role or the user).</summary>
        public static bool CanEdit(ModuleInfo module, UserInfo user)
        {
            if (user.IsSuperUser || user.IsInRole("Administrators")) return true;
            if (user.UserID < 0 || module == null) return false;
            return Convert.ToInt32(Db.Scalar("SELECT COUNT(*) FROM {q}ModulePermission p JOIN {q}UserRoles ur ON ur.RoleID = p.RoleID WHERE p.ModuleID = ? AND p.PermissionKey = 'EDIT' AND ur.UserID = ?",
                module.ModuleID, user.UserID)) > 0 || HasUserPermission(module, user, "EDIT")
                || Convert.ToInt32(Db.Scalar("SELECT COUNT(*) FROM {q}TabPermission tp JOIN {q}Permission p ON p.PermissionID = tp.PermissionID WHERE tp.TabID = ? AND p.PermissionCode = 'SYSTEM_TAB' AND p.PermissionKey = 'EDIT' AND tp.AllowAccess = 1" +
                    " AND (tp.UserID = ? OR tp.RoleID IN (SELECT RoleID FROM {q}UserRoles WHERE UserID = ?))", module.TabID, user.UserID, user.UserID)) > 0;
        }

        /// <summary>A right given to the user himself rather than to a role.</summary>
        private static bool HasUserPermission(ModuleInfo module, UserInfo user, string permissionKey)
        {
            return user.UserID >= 0 && Convert.ToInt32(Db.Scalar("SELECT COUNT(*) FROM {q}ModulePermission WHERE ModuleID = ? AND PermissionKey = ? AND UserID = ?",
                module.ModuleID, permissionKey, user.UserID)) > 0;
        }

        /// <summary>Whether the user may see the module: open to all unless VIEW roles are set on it.</summary>
        public static bool CanView(ModuleInfo module, UserInfo user)
        {
            if (CanEdit(module, user)) return true;
            DataTable roles = Db.Table("SELECT p.RoleID, p.UserID FROM {q}ModulePermission p WHERE p.ModuleID = ? AND p.PermissionKey = 'VIEW'", module.ModuleID);
            if (roles.Rows.Count == 0) return true;
            foreach (DataRow r in roles.Rows)
            {
                if (Convert.ToInt32(r[1]) >= 0) { if (Convert.ToInt32(r[1]) == user.UserID) return true; continue; }
                int roleId = Convert.ToInt32(r[0]);
                if (roleId == -1 && user.UserID < 0) return true;
                if (roleId == -2) return true;
            }
            return Convert.ToInt32(Db.Scalar("SELECT COUNT(*) FROM {q}ModulePermission p JOIN {q}UserRoles ur ON ur.RoleID = p.RoleID WHERE p.ModuleID = ? AND p.PermissionKey = 'VIEW' AND ur.UserID = ?",
                module.ModuleID, user.UserID)) > 0;
        }
    }

    /// <summary>Base of every module control: its module, page, portal and user.</summary>
    public class PortalModuleBase : UserControl
    {
        private ModuleInfo moduleConfiguration;
        private string localResourceFile;
        private int nextActionId = -1;
        private Hashtable settings;

        public ModuleInfo ModuleConfiguration
        {
            get { return moduleConfiguration; }
            set { moduleConfiguration = value; }
        }

        public int ModuleId
        {
            get { return moduleConfiguration == null ? -1 : moduleConfiguration.ModuleID; }
            set { if (moduleConfiguration == null) moduleConfiguration = new ModuleInfo(); moduleConfiguration.ModuleID = value; }
        }

        public int TabId
        {
            get { return moduleConfiguration == null ? PortalSettings.ActiveTab.TabID : moduleConfiguration.TabID; }
            set { if (moduleConfiguration == null) moduleConfiguration = new ModuleInfo(); moduleConfiguration.TabID = value; }
        }

        public int TabModuleId
        {
            get { return moduleConfiguration == null ? -1 : moduleConfiguration.TabModuleID; }
            set { if (moduleConfiguration == null) moduleConfiguration = new ModuleInfo(); moduleConfiguration.TabModuleID = value; }
        }

        public int PortalId { get { return PortalSettings.PortalId; } }
        public PortalSettings PortalSettings { get { return PortalController.GetCurrentPortalSettings(); } }
        public PortalAliasInfo PortalAlias { get { return PortalSettings.PortalAlias; } }
        public UserInfo UserInfo { get { return UserController.GetCurrentUserInfo(); } }
        public int UserId { get { return UserInfo.UserID; } }
        public string ModulePath { get { return TemplateSourceDirectory + "/"; } }
        public string ControlPath { get { return TemplateSourceDirectory + "/"; } }
        public string HelpURL { get; set; }
        public string ControlName { get { return Path.GetFileName(AppRelativeVirtualPath ?? ""); } }
        public bool IsEditable { get { return ModuleController.CanEdit(moduleConfiguration, UserInfo); } }
        /// <summary>
        /// Always false in this stub. DNN works this out from the active page, giving true on the
        /// pages of the host menu.
        /// </summary>
        public bool IsHostMenu { get { return false; } }

        /// <summary>The control's own resource file: App_LocalResources/&lt;control file name&gt; beside it.</summary>
        public string LocalResourceFile
        {
            get { return localResourceFile ?? (TemplateSourceDirectory + "/App_LocalResources/" + ControlName); }
            set { localResourceFile = value; }
        }

        public Hashtable Settings
        {
            get
            {
                if (settings == null)
                {
                    ModuleController mc = new ModuleController();
                    settings = mc.GetModuleSettings(ModuleId);
                    foreach (DictionaryEntry e in mc.GetTabModuleSettings(TabModuleId)) settings[e.Key] = e.Value;
                }
                return settings;
            }
        }

        /// <summary>
        /// Mono keeps a naming container's table of child IDs from its first lookup, so a child that a module
        /// renames in its Page_Load is not found by the name it rendered with; such a child is looked up again
        /// by walking the controls.
        /// </summary>
        protected override Control FindControl(string id, int pathOffset)
        {
            Control found = base.FindControl(id, pathOffset);
            if (found != null || pathOffset >= id.Length) return found;
            string rest = id.Substring(pathOffset);
            int separator = rest.IndexOf(IdSeparator);
            Control child = FindChild(this, separator < 0 ? rest : rest.Substring(0, separator));
            return child == null || separator < 0 ? child : child.FindControl(rest.Substring(separator + 1));
        }

        private static Control FindChild(Control parent, string id)
        {
            foreach (Control c in parent.Controls)
            {
                if (c.ID == id) return c;
                Control found = c is INamingContainer ? null : FindChild(c, id);
                if (found != null) return found;
            }
            return null;
        }

        public int GetNextActionID()
        {
            nextActionId++;
            return nextActionId;
        }

        public string EditUrl() { return EditUrl("", "", "Edit"); }
        public string EditUrl(string controlKey) { return EditUrl("", "", controlKey); }
        public string EditUrl(string keyName, string keyValue) { return EditUrl(keyName, keyValue, "Edit"); }
        public string EditUrl(string keyName, string keyValue, string controlKey) { return EditUrl(keyName, keyValue, controlKey, new string[0]); }

        public string EditUrl(string keyName, string keyValue, string controlKey, params string[] additionalParameters)
        {
            List<string> p = new List<string> { "mid=" + ModuleId };
            if (!string.IsNullOrEmpty(keyName) && !string.IsNullOrEmpty(keyValue)) p.Add(keyName + "=" + keyValue);
            p.AddRange(additionalParameters);
            return DotNetNuke.Common.Globals.NavigateURL(TabId, string.IsNullOrEmpty(controlKey) ? "Edit" : controlKey, p.ToArray());
        }
    }

    public class ModuleSettingsBase : PortalModuleBase
    {
        private Hashtable moduleSettings;
        private Hashtable tabModuleSettings;

        public Hashtable ModuleSettings
        {
            get { return moduleSettings ?? (moduleSettings = new ModuleController().GetModuleSettings(ModuleId)); }
        }

        public Hashtable TabModuleSettings
        {
            get { return tabModuleSettings ?? (tabModuleSettings = new ModuleController().GetTabModuleSettings(TabModuleId)); }
        }

        public virtual void LoadSettings() { }
        public virtual void UpdateSettings() { }
    }
}

namespace DotNetNuke.Entities.Modules.Communications
{
    public class ModuleCommunicationEventArgs : EventArgs
    {
        public string Sender { get; set; }
        public string Target { get; set; }
        public string Text { get; set; }
        public string Type { get; set; }
        public object Value { get; set; }
    }

    public delegate void ModuleCommunicationEventHandler(object sender, ModuleCommunicationEventArgs e);

    /// <summary>A module that sends messages to the other modules of the page.</summary>
    public interface IModuleCommunicator { event ModuleCommunicationEventHandler ModuleCommunication; }

    /// <summary>A module that receives the messages of the page's communicators.</summary>
    public interface IModuleListener { void OnModuleCommunication(object s, ModuleCommunicationEventArgs e); }

    /// <summary>Joins the module controls of one request: every communicator's messages reach every listener.</summary>
    public class ModuleCommunicate
    {
        public static void LoadCommunicator(System.Web.UI.Control ctrl)
        {
            HttpContext ctx = HttpContext.Current;
            if (ctx == null) return;
            List<IModuleCommunicator> senders = (List<IModuleCommunicator>)ctx.Items["ModuleCommunicators"] ?? new List<IModuleCommunicator>();
            List<IModuleListener> listeners = (List<IModuleListener>)ctx.Items["ModuleListeners"] ?? new List<IModuleListener>();
            ctx.Items["ModuleCommunicators"] = senders;
            ctx.Items["ModuleListeners"] = listeners;
            IModuleCommunicator sender = ctrl as IModuleCommunicator;
            IModuleListener listener = ctrl as IModuleListener;
            if (sender != null)
            {
                foreach (IModuleListener l in listeners) sender.ModuleCommunication += l.OnModuleCommunication;
                senders.Add(sender);
            }
            if (listener != null)
            {
                foreach (IModuleCommunicator c in senders) if (!ReferenceEquals(c, listener)) c.ModuleCommunication += listener.OnModuleCommunication;
                listeners.Add(listener);
            }
        }
    }
}

namespace DotNetNuke.Entities.Modules.Definitions
{
    public class ModuleDefinitionInfo
    {
        public int ModuleDefID { get; set; }
        public int DesktopModuleID { get; set; }
        public string FriendlyName { get; set; }
        public int DefaultCacheTime { get; set; }
    }

    public class ModuleDefinitionController
    {
        public ModuleDefinitionInfo GetModuleDefinition(int moduleDefId)
        {
            return CBO.FillObject<ModuleDefinitionInfo>(Db.Reader("SELECT * FROM {q}ModuleDefinitions WHERE ModuleDefID = ?", moduleDefId));
        }

        public ArrayList GetModuleDefinitions(int desktopModuleId)
        {
            return CBO.FillCollection(Db.Reader("SELECT * FROM {q}ModuleDefinitions WHERE DesktopModuleID = ? ORDER BY ModuleDefID", desktopModuleId), typeof(ModuleDefinitionInfo));
        }

        public ModuleDefinitionInfo GetModuleDefinitionByName(int desktopModuleId, string friendlyName)
        {
            return CBO.FillObject<ModuleDefinitionInfo>(Db.Reader("SELECT * FROM {q}ModuleDefinitions WHERE DesktopModuleID = ? AND FriendlyName = ?", desktopModuleId, friendlyName));
        }
    }
}

namespace DotNetNuke.Entities.Modules.Actions
{
    public class ModuleActionType
    {
        public const string AddContent = "AddContent.Action";
        public const string EditContent = "EditContent.Action";
        public const string ContentOptions = "ContentOptions.Action";
        public const string OnlineHelp = "OnlineHelp.Action";
        public const string ModuleHelp = "ModuleHelp.Action";
        public const string ModuleSettings = "ModuleSettings.Action";
        public const string ExportModule = "ExportModule.Action";
        public const string ImportModule = "ImportModule.Action";
        public const string SyndicateModule = "SyndicateModule.Action";
        public const string PrintModule = "PrintModule.Action";
        public const string DeleteModule = "DeleteModule.Action";
    }

    public class ModuleAction
    {
        public ModuleAction(int id, string title, string cmdName, string cmdArg, string icon, string url, string clientScript, bool useActionEvent, SecurityAccessLevel secure, bool visible, bool newWindow)
            : this(id, title, cmdName, cmdArg, icon, url, useActionEvent, secure, visible, newWindow)
        {
            ClientScript = clientScript;
        }

        public ModuleAction(int id, string title, string cmdName, string cmdArg, string icon, string url, bool useActionEvent, SecurityAccessLevel secure, bool visible, bool newWindow)
        {
            ID = id; Title = title; CommandName = cmdName; CommandArgument = cmdArg; Icon = icon; Url = url;
            UseActionEvent = useActionEvent; Secure = secure; Visible = visible; NewWindow = newWindow;
            Actions = new ModuleActionCollection();
        }

        public int ID { get; set; }
        public string Title { get; set; }
        public string CommandName { get; set; }
        public string CommandArgument { get; set; }
        public string Icon { get; set; }
        public string Url { get; set; }
        public bool UseActionEvent { get; set; }
        public SecurityAccessLevel Secure { get; set; }
        public bool Visible { get; set; }
        public bool NewWindow { get; set; }
        public ModuleActionCollection Actions { get; set; }
        public string ClientScript { get; set; }
    }

    /// <summary>An action chosen in the action menu, for the handlers the module registered (Skin.RegisterModuleActionEvent).</summary>
    public class ActionEventArgs : EventArgs
    {
        public ActionEventArgs(ModuleAction action, ModuleInfo moduleConfiguration)
        {
            Action = action; ModuleConfiguration = moduleConfiguration;
        }

        public ModuleAction Action { get; private set; }
        public ModuleInfo ModuleConfiguration { get; private set; }
    }

    public delegate void ActionEventHandler(object sender, ActionEventArgs e);

    public class ModuleActionCollection : CollectionBase
    {
        public ModuleAction this[int index] { get { return (ModuleAction)List[index]; } }

        public ModuleAction Add(ModuleAction action)
        {
            List.Add(action);
            return action;
        }

        public ModuleAction Add(int id, string title, string cmdName, string cmdArg, string icon, string url, bool useActionEvent, SecurityAccessLevel secure, bool visible, bool newWindow)
        {
            return Add(new ModuleAction(id, title, cmdName, cmdArg, icon, url, useActionEvent, secure, visible, newWindow));
        }

        public ModuleAction Add(int id, string title, string cmdName, string cmdArg, string icon, string url, string clientScript, bool useActionEvent, SecurityAccessLevel secure, bool visible, bool newWindow)
        {
            return Add(new ModuleAction(id, title, cmdName, cmdArg, icon, url, clientScript, useActionEvent, secure, visible, newWindow));
        }
    }
}
