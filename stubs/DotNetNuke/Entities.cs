// Stand-in for DNN's portals, pages (tabs), users and roles, host settings and permissions, kept in the
// host's MariaDB tables.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Web;
using DotNetNuke.Data;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Users;

namespace DotNetNuke.Entities.Portals
{
    public class PortalAliasInfo
    {
        public int PortalAliasID { get; set; }
        public int PortalID { get; set; }
        public string HTTPAlias { get; set; }
    }

    /// <summary>The portal's aliases by name; the stand-in's one portal answers to the address it is asked at.</summary>
    public class PortalAliasCollection : System.Collections.Specialized.NameObjectCollectionBase
    {
        public PortalAliasInfo this[string key] { get { return (PortalAliasInfo)BaseGet(key); } set { BaseSet(key, value); } }
        public void Add(string key, PortalAliasInfo value) { BaseAdd(key, value); }
    }

    public class PortalAliasController
    {
        public static string CurrentAlias
        {
            get { return HttpContext.Current != null ? HttpContext.Current.Request.Url.Authority + DotNetNuke.Common.Globals.ApplicationPath : "localhost"; }
        }

        public PortalAliasCollection GetPortalAliasByPortalID(int portalId)
        {
            PortalAliasCollection aliases = new PortalAliasCollection();
            // DNN reads every alias of the portal from its PortalAlias table; this stub returns at
            // most one, the current request address keyed by itself, and none for a portal id that
            // is not found.
            if (new PortalController().GetPortal(portalId) != null) aliases.Add(CurrentAlias, new PortalAliasInfo { PortalID = portalId, HTTPAlias = CurrentAlias });
            return aliases;
        }
    }

    public class PortalInfo
    {
        public int PortalID { get; set; }
        public string PortalName { get; set; }
        public Guid GUID { get; set; }
        public int AdministratorId { get; set; }
        public int AdministratorRoleId { get; set; }
        public string AdministratorRoleName { get; set; }
        public int RegisteredRoleId { get; set; }
        public string HomeDirectory { get; set; }
        public string HomeDirectoryMapPath { get { return System.IO.Path.Combine(DotNetNuke.Common.Globals.ApplicationMapPath, HomeDirectory.Replace('\\', '/')) + "/"; } }
        /// <summary>
        /// Fixed to en-US in this stub; DNN reads the portal's own default language.
        /// </summary>
        public string DefaultLanguage { get { return "en-US"; } }
    }

    public class PortalSettings
    {
        public const string Version5 = "05.06.03";
        private Hashtable hostSettings;

        public int PortalId { get; set; }
        public string PortalName { get; set; }
        public Guid GUID { get; set; }
        public string HomeDirectory { get; set; }
        public string HomeDirectoryMapPath { get; set; }
        public int AdministratorId { get; set; }
        public int AdministratorRoleId { get; set; }
        public string AdministratorRoleName { get; set; }
        public int RegisteredRoleId { get; set; }
        /// <summary>
        /// This property and LogoFile, FooterText, Email, SuperTabId and TimeZoneOffset below
        /// return fixed values in this stub, where DNN reads each from the portal's record or the
        /// host's settings.
        /// </summary>
        public string RegisteredRoleName { get { return "Registered Users"; } }
        public string LogoFile { get { return ""; } }
        public string FooterText { get { return ""; } }
        public int HomeTabId { get; set; }
        public TabInfo ActiveTab { get; set; }
        public PortalAliasInfo PortalAlias { get; set; }
        public string DefaultLanguage { get { return "en-US"; } }
        public string Version { get { return Version5; } }
        public string Email { get { return "admin@localhost"; } }
        /// <summary>The portal's disk quota in MB (0: no limit).</summary>
        public int HostSpace { get { return 0; } }
        public int SuperTabId { get { return -1; } }
        public static PortalSettings Current { get { return PortalController.GetCurrentPortalSettings(); } }
        public int TimeZoneOffset { get { return 0; } }

        /// <summary>The portal's pages (deleted ones left out), in menu order.</summary>
        public ArrayList DesktopTabs
        {
            get
            {
                ArrayList tabs = new ArrayList();
                foreach (TabInfo t in new TabController().GetTabs(PortalId)) if (!t.IsDeleted) tabs.Add(t);
                return tabs;
            }
        }
        public UserInfo UserInfo { get { return UserController.GetCurrentUserInfo(); } }
        public int UserId { get { return UserInfo.UserID; } }

        public Hashtable HostSettings
        {
            get
            {
                if (hostSettings == null)
                {
                    hostSettings = new Hashtable();
                    foreach (DataRow r in Db.Table("SELECT SettingName, SettingValue FROM {q}HostSettings").Rows)
                        hostSettings[r["SettingName"].ToString()] = r["SettingValue"].ToString();
                }
                return hostSettings;
            }
        }

        public PortalSettings() { }

        /// <summary>The settings of the alias's portal with the given page active (its home page for -1).</summary>
        public PortalSettings(int tabId, PortalAliasInfo portalAlias)
        {
            PortalInfo portal = new PortalController().GetPortal(portalAlias.PortalID) ?? new PortalController().GetPortal(0);
            PortalId = portal.PortalID;
            PortalName = portal.PortalName;
            GUID = portal.GUID;
            HomeDirectory = DotNetNuke.Common.Globals.ApplicationPath + "/" + portal.HomeDirectory + "/";
            HomeDirectoryMapPath = portal.HomeDirectoryMapPath;
            AdministratorId = portal.AdministratorId;
            AdministratorRoleId = portal.AdministratorRoleId;
            AdministratorRoleName = portal.AdministratorRoleName;
            RegisteredRoleId = portal.RegisteredRoleId;
            if (string.IsNullOrEmpty(portalAlias.HTTPAlias))
                portalAlias.HTTPAlias = HttpContext.Current != null ? HttpContext.Current.Request.Url.Authority : "localhost";
            PortalAlias = portalAlias;
            TabController tc = new TabController();
            HomeTabId = tc.GetHomeTabId(PortalId);
            ActiveTab = tc.GetTab(tabId, PortalId, false) ?? tc.GetTab(HomeTabId, PortalId, false);
            // a page without a skin or container of its own shows the portal's default ones
            if (ActiveTab != null && string.IsNullOrEmpty(ActiveTab.SkinSrc)) ActiveTab.SkinSrc = "[G]Skins/Default/Default.ascx";
            if (ActiveTab != null && string.IsNullOrEmpty(ActiveTab.ContainerSrc)) ActiveTab.ContainerSrc = "[G]Containers/Default/Container.ascx";
            if (ActiveTab != null) ActiveTab.Modules = new ModuleController().GetPortalTabModules(PortalId, ActiveTab.TabID);
        }
    }

    public class PortalController
    {
        /// <summary>The settings of this request, made once per request from the tabid in the address.</summary>
        public static PortalSettings GetCurrentPortalSettings()
        {
            HttpContext ctx = HttpContext.Current;
            PortalSettings ps = ctx == null ? null : (PortalSettings)ctx.Items["PortalSettings"];
            if (ps == null)
            {
                int tabId;
                if (ctx == null || !int.TryParse(ctx.Request.QueryString["tabid"], out tabId)) tabId = -1;
                // Unlike DNN, which picks the portal from the request's alias, this stub always
                // asks for portal 0 and takes the page from the tabid query value (-1, the home
                // page, when it is missing or not a number); without an HttpContext nothing is
                // kept, so each call builds new settings.
                ps = new PortalSettings(tabId, new PortalAliasInfo { PortalID = 0 });
                if (ctx != null) ctx.Items["PortalSettings"] = ps;
            }
            return ps;
        }

        public PortalInfo GetPortal(int portalId)
        {
            foreach (PortalInfo p in GetPortals()) if (p.PortalID == portalId) return p;
            return null;
        }

        /// <summary>The bytes of the files under the portal's home folder.</summary>
        public long GetPortalSpaceUsedBytes(int portalId)
        {
            string dir = GetPortal(portalId).HomeDirectoryMapPath;
            long total = 0;
            if (System.IO.Directory.Exists(dir))
                foreach (string f in System.IO.Directory.GetFiles(dir, "*", System.IO.SearchOption.AllDirectories)) total += new System.IO.FileInfo(f).Length;
            return total;
        }

        public static Dictionary<string, string> GetPortalSettingsDictionary(int portalId)
        {
            Dictionary<string, string> settings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (DataRow r in Db.Table("SELECT SettingName, SettingValue FROM {q}PortalSettings WHERE PortalID = ?", portalId).Rows)
                settings[r["SettingName"].ToString()] = r["SettingValue"].ToString();
            return settings;
        }

        public static void UpdatePortalSetting(int portalId, string settingName, string settingValue)
        {
            Db.Execute("REPLACE INTO {q}PortalSettings (PortalID, SettingName, SettingValue) VALUES (?, ?, ?)", portalId, settingName, settingValue);
        }

        public ArrayList GetPortals()
        {
            return DotNetNuke.Common.Utilities.CBO.FillCollection(Db.Reader(
                "SELECT p.*, r.RoleName AS AdministratorRoleName FROM {q}Portals p LEFT JOIN {q}Roles r ON r.RoleID = p.AdministratorRoleId ORDER BY p.PortalID"), typeof(PortalInfo));
        }
    }
}

namespace DotNetNuke.Entities.Tabs
{
    public class TabInfo
    {
        private DotNetNuke.Security.Permissions.TabPermissionCollection tabPermissions;

        public TabInfo() { IsVisible = true; ParentId = -1; }

        public int TabID { get; set; }
        public int PortalID { get; set; }
        public string TabName { get; set; }
        public string Title { get; set; }
        public int TabOrder { get; set; }
        public bool IsVisible { get; set; }
        public bool IsDeleted { get; set; }
        public string SkinSrc { get; set; }
        public string ContainerSrc { get; set; }
        public int ParentId { get; set; }
        private ArrayList breadCrumbs;
        /// <summary>The page and its parents, the top one first (pages here have no parents).</summary>
        public ArrayList BreadCrumbs { get { return breadCrumbs ?? (breadCrumbs = new ArrayList { this }); } set { breadCrumbs = value; } }
        /// <summary>The roles that administer the page: the portal's administrators.</summary>
        public string AdministratorRoles { get { return "Administrators;"; } }
        /// <summary>
        /// SkinPath and ContainerPath always point at the default skin and container folders in
        /// this stub, even when SkinSrc or ContainerSrc name others; DNN derives them from the
        /// page's own skin and container.
        /// </summary>
        public string SkinPath { get { return DotNetNuke.Common.Globals.ApplicationPath + "/Portals/_default/Skins/Default/"; } }
        public string ContainerPath { get { return DotNetNuke.Common.Globals.ApplicationPath + "/Portals/_default/Containers/Default/"; } }
        /// <summary>The page's modules; the page renders those whose IsDeleted is still false.</summary>
        public ArrayList Modules { get; set; }
        public int Level { get; set; }
        public string IconFile { get; set; }
        public bool DisableLink { get; set; }
        public string Url { get; set; }
        public string TabPath { get; set; }
        public string Description { get; set; }
        public string KeyWords { get; set; }
        /// <summary>
        /// Always false in this stub; DNN reports true for the portal's admin pages.
        /// </summary>
        public bool IsAdminTab { get { return false; } }

        /// <summary>The page's permissions, read when first asked for; AddTab saves them with a new page.</summary>
        public DotNetNuke.Security.Permissions.TabPermissionCollection TabPermissions
        {
            get { return tabPermissions ?? (tabPermissions = TabID > 0 ? new DotNetNuke.Security.Permissions.TabPermissionController().GetTabPermissionsCollectionByTabID(TabID, PortalID) : new DotNetNuke.Security.Permissions.TabPermissionCollection()); }
            set { tabPermissions = value; }
        }

        /// <summary>A copy of the page with a copy of its permissions.</summary>
        public TabInfo Clone()
        {
            TabInfo copy = (TabInfo)MemberwiseClone();
            copy.tabPermissions = new DotNetNuke.Security.Permissions.TabPermissionCollection();
            foreach (DotNetNuke.Security.Permissions.TabPermissionInfo p in TabPermissions) copy.tabPermissions.Add(p);
            return copy;
        }
    }

    public class TabController
    {
        private static List<TabInfo> Load(int portalId)
        {
            return DotNetNuke.Common.Utilities.CBO.FillCollection<TabInfo>(Db.Reader("SELECT * FROM {q}Tabs WHERE PortalID = ? ORDER BY TabOrder, TabID", portalId));
        }

        public int GetHomeTabId(int portalId)
        {
            object id = Db.Scalar("SELECT MIN(TabID) FROM {q}Tabs WHERE PortalID = ? AND IsDeleted = 0", portalId);
            return id == null ? -1 : Convert.ToInt32(id);
        }

        public TabInfo GetTab(int tabId, int portalId, bool ignoreCache)
        {
            // ignoreCache is ignored: each call reads all of the portal's pages from the database
            // and picks the one with the id, whereas DNN serves pages from its cache unless told
            // to bypass it.
            return Load(portalId).Find(t => t.TabID == tabId);
        }

        public TabInfo GetTab(int tabId)
        {
            return DotNetNuke.Common.Utilities.CBO.FillObject<TabInfo>(Db.Reader("SELECT * FROM {q}Tabs WHERE TabID = ?", tabId));
        }

        public Dictionary<int, TabInfo> GetTabsByPortal(int portalId)
        {
            Dictionary<int, TabInfo> tabs = new Dictionary<int, TabInfo>();
            foreach (TabInfo t in Load(portalId)) tabs[t.TabID] = t;
            return tabs;
        }

        public ArrayList GetTabs(int portalId)
        {
            return new ArrayList(Load(portalId));
        }

        public TabInfo GetTabByName(string tabName, int portalId)
        {
            return Load(portalId).Find(t => !t.IsDeleted && string.Equals(t.TabName, tabName, StringComparison.OrdinalIgnoreCase));
        }

        public TabInfo GetTabByName(string tabName, int portalId, int parentId)
        {
            return Load(portalId).Find(t => !t.IsDeleted && t.ParentId == parentId && string.Equals(t.TabName, tabName, StringComparison.OrdinalIgnoreCase));
        }

        public ArrayList GetTabsByParentId(int parentId, int portalId)
        {
            return new ArrayList(Load(portalId).FindAll(t => !t.IsDeleted && t.ParentId == parentId));
        }

        public static List<TabInfo> GetPortalTabs(int portalId, int excludeTabId, bool includeNoneSpecified, string noneSpecifiedText, bool includeHidden, bool includeDeleted, bool includeURL, bool checkViewPermission, bool checkEditPermission)
        {
            List<TabInfo> list = new List<TabInfo>();
            if (includeNoneSpecified) list.Add(new TabInfo { TabID = -1, TabName = noneSpecifiedText, PortalID = portalId });
            // includeURL, checkViewPermission and checkEditPermission are ignored in this stub, so
            // pages are kept whatever the current user's rights; DNN leaves out pages the user may
            // not view or edit when those flags are set.
            foreach (TabInfo t in Load(portalId))
            {
                if (t.TabID == excludeTabId || (!includeHidden && !t.IsVisible) || (!includeDeleted && t.IsDeleted)) continue;
                list.Add(t);
            }
            return list;
        }

        public int AddTab(TabInfo tab)
        {
            int tabId = Db.Insert("INSERT INTO {q}Tabs (PortalID, TabName, TabOrder, IsVisible, IsDeleted, ParentId, Title, Description, KeyWords) VALUES (?, ?, ?, ?, 0, ?, ?, ?, ?)",
                tab.PortalID, tab.TabName, tab.TabOrder, tab.IsVisible, tab.ParentId, tab.Title, tab.Description, tab.KeyWords);
            DotNetNuke.Security.Permissions.TabPermissionController permissions = new DotNetNuke.Security.Permissions.TabPermissionController();
            foreach (DotNetNuke.Security.Permissions.TabPermissionInfo p in tab.TabPermissions)
            {
                p.TabID = tabId;
                permissions.AddTabPermission(p);
            }
            return tabId;
        }

        public void UpdateTab(TabInfo tab)
        {
            // Only these columns are written in this stub; the skin and container, IsDeleted and
            // the page's permissions keep their stored values, whereas DNN's UpdateTab saves them
            // as well.
            Db.Execute("UPDATE {q}Tabs SET TabName = ?, Title = ?, Description = ?, KeyWords = ?, IsVisible = ?, ParentId = ? WHERE TabID = ?",
                tab.TabName, tab.Title, tab.Description, tab.KeyWords, tab.IsVisible, tab.ParentId, tab.TabID);
        }

        /// <summary>Deletes the page with its module instances and permissions.</summary>
        public void DeleteTab(int tabId, int portalId)
        {
            Db.Execute("DELETE FROM {q}TabPermission WHERE TabID = ?", tabId);
            Db.Execute("DELETE FROM {q}TabModules WHERE TabID = ?", tabId);
            Db.Execute("DELETE FROM {q}Tabs WHERE TabID = ?", tabId);
        }
    }
}

namespace DotNetNuke.Entities.Users
{
    [Serializable]
    public class UserProfile
    {
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string FullName { get { return (FirstName + " " + LastName).Trim(); } }
        public string PreferredLocale { get; set; }
        public string Website { get; set; }
        public string GetPropertyValue(string name)
        {
            System.Reflection.PropertyInfo p = GetType().GetProperty(name);
            return p == null ? "" : Convert.ToString(p.GetValue(this, null));
        }
    }

    [Serializable]
    public class UserMembership
    {
        public string Email { get; set; }
        public string Password { get; set; }
        public bool Approved { get; set; }
    }

    [Serializable]
    public class UserInfo
    {
        private UserProfile profile;
        private string[] roles;

        public UserInfo() { UserID = -1; PortalID = 0; Username = ""; }

        public int UserID { get; set; }
        public int PortalID { get; set; }
        public string Username { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string DisplayName { get; set; }
        public string Email { get; set; }
        public string Password { get; set; }
        public bool IsSuperUser { get; set; }
        /// <summary>
        /// Approved is always true in this stub; DNN takes approval, with lockout state, from its
        /// membership provider.
        /// </summary>
        public UserMembership Membership { get { return new UserMembership { Password = Password, Approved = true, Email = Email }; } }
        public string FullName { get { return (FirstName + " " + LastName).Trim(); } }

        public UserProfile Profile
        {
            get { return profile ?? (profile = new UserProfile { FirstName = FirstName, LastName = LastName }); }
            set { profile = value; }
        }

        /// <summary>The names of the user's roles on the portal.</summary>
        public string[] Roles
        {
            get { return roles ?? (roles = UserID < 0 ? new string[0] : new DotNetNuke.Security.Roles.RoleController().GetRolesByUser(UserID, PortalID)); }
            set { roles = value; }
        }

        public bool IsInRole(string role)
        {
            if (IsSuperUser) return true;
            if (role == "All Users") return true;
            if (role == "Unauthenticated Users") return UserID < 0;
            return Array.Exists(Roles, r => string.Equals(r, role, StringComparison.OrdinalIgnoreCase));
        }
    }

    /// <summary>A role of a user (DNN keeps it with the users).</summary>
    public class UserRoleInfo : DotNetNuke.Security.Roles.RoleInfo
    {
        public int UserID { get; set; }
        public string FullName { get; set; }
    }

    public class UserController
    {
        private const string Columns = "UserID, PortalID, Username, FirstName, LastName, DisplayName, Email, Password, IsSuperUser";

        /// <summary>The signed-in user of this request, or an anonymous user with UserID -1.</summary>
        public static UserInfo GetCurrentUserInfo()
        {
            HttpContext ctx = HttpContext.Current;
            if (ctx == null) return new UserInfo();
            UserInfo user = (UserInfo)ctx.Items["UserInfo"];
            if (user == null)
            {
                if (ctx.Request.IsAuthenticated) user = GetUserByName(0, ctx.User.Identity.Name);
                user = user ?? new UserInfo();
                ctx.Items["UserInfo"] = user;
            }
            return user;
        }

        public static UserInfo GetCachedUser(int portalId, string userName)
        {
            return GetUserByName(portalId, userName);
        }

        public static UserInfo GetUserByName(int portalId, string userName)
        {
            // portalId is ignored in this stub: the name is looked up among the users of all
            // portals, whereas DNN limits the lookup to the portal and its super users.
            return DotNetNuke.Common.Utilities.CBO.FillObject<UserInfo>(Db.Reader("SELECT " + Columns + " FROM {q}Users WHERE Username = ?", userName));
        }

        public static UserInfo GetUserByName(int portalId, string userName, bool isHydrated)
        {
            return GetUserByName(portalId, userName);
        }

        public static UserInfo GetUser(int portalId, int userId, bool isHydrated)
        {
            return DotNetNuke.Common.Utilities.CBO.FillObject<UserInfo>(Db.Reader("SELECT " + Columns + " FROM {q}Users WHERE UserID = ?", userId));
        }

        public UserInfo GetUser(int portalId, int userId)
        {
            return GetUser(portalId, userId, false);
        }

        /// <summary>One page (0-based) of the portal's users and the total number of users.</summary>
        public static ArrayList GetUsers(int portalId, bool isHydrated, int pageIndex, int pageSize, ref int totalRecords)
        {
            return GetUsersByUserName(portalId, isHydrated, "%", pageIndex, pageSize, ref totalRecords);
        }

        public static ArrayList GetUsers(int portalId, bool isHydrated)
        {
            return GetUsers(portalId);
        }

        public static ArrayList GetUsers(int portalId)
        {
            int total = 0;
            return GetUsers(portalId, false, 0, int.MaxValue, ref total);
        }

        public static ArrayList GetUsersByUserName(int portalId, bool isHydrated, string userNameToMatch, int pageIndex, int pageSize, ref int totalRecords)
        {
            // portalId is not used in either query here, so the total and the page cover the users
            // of every portal; DNN counts and returns only the portal's users.
            totalRecords = Convert.ToInt32(Db.Scalar("SELECT COUNT(*) FROM {q}Users WHERE Username LIKE ?", userNameToMatch));
            if (pageSize < 0) pageSize = int.MaxValue;
            return DotNetNuke.Common.Utilities.CBO.FillCollection(Db.Reader("SELECT " + Columns + " FROM {q}Users WHERE Username LIKE ? ORDER BY Username LIMIT ? OFFSET ?",
                userNameToMatch, pageSize, (long)pageIndex * pageSize), typeof(UserInfo));
        }

        public static bool ValidateUser(string userName, string password)
        {
            UserInfo user = GetUserByName(0, userName);
            return user != null && user.Password == password;
        }

        /// <summary>The user when the name and password match, else null with LOGIN_FAILURE.</summary>
        public static UserInfo ValidateUser(int portalId, string userName, string password, string verificationCode, string portalName, string ip, ref DotNetNuke.Security.Membership.UserLoginStatus loginStatus)
        {
            // In this stub the stored password is compared with the given one as plain strings,
            // verificationCode, portalName and ip are ignored, and only failure, success or super
            // user is reported; DNN checks the password through its membership provider and can
            // also report locked-out or unapproved users.
            UserInfo user = GetUserByName(portalId, userName);
            if (user == null || user.Password != password) { loginStatus = DotNetNuke.Security.Membership.UserLoginStatus.LOGIN_FAILURE; return null; }
            loginStatus = user.IsSuperUser ? DotNetNuke.Security.Membership.UserLoginStatus.LOGIN_SUPERUSER : DotNetNuke.Security.Membership.UserLoginStatus.LOGIN_SUCCESS;
            return user;
        }
    }
}

namespace DotNetNuke.Security.Roles
{
    public class RoleInfo
    {
        public int RoleID { get; set; }
        public int PortalID { get; set; }
        public string RoleName { get; set; }
        public string Description { get; set; }
    }

    public class RoleController
    {
        public string[] GetRoleNames(int portalId)
        {
            List<string> names = new List<string>();
            foreach (RoleInfo r in GetPortalRoles(portalId)) names.Add(r.RoleName);
            return names.ToArray();
        }

        public ArrayList GetUsersByRoleName(int portalId, string roleName)
        {
            return DotNetNuke.Common.Utilities.CBO.FillCollection(Db.Reader(
                "SELECT u.UserID, u.PortalID, u.Username, u.FirstName, u.LastName, u.DisplayName, u.Email, u.IsSuperUser FROM {q}Users u JOIN {q}UserRoles ur ON ur.UserID = u.UserID JOIN {q}Roles r ON r.RoleID = ur.RoleID WHERE r.PortalID = ? AND r.RoleName = ?",
                portalId, roleName), typeof(UserInfo));
        }

        public ArrayList GetPortalRoles(int portalId)
        {
            return DotNetNuke.Common.Utilities.CBO.FillCollection(Db.Reader("SELECT * FROM {q}Roles WHERE PortalID = ? ORDER BY RoleName", portalId), typeof(RoleInfo));
        }

        public ArrayList GetUserRoles(int portalId, int userId, bool includePrivate)
        {
            return DotNetNuke.Common.Utilities.CBO.FillCollection(Db.Reader(
                "SELECT r.*, ur.UserID FROM {q}Roles r JOIN {q}UserRoles ur ON ur.RoleID = r.RoleID WHERE r.PortalID = ? AND ur.UserID = ?", portalId, userId), typeof(UserRoleInfo));
        }

        public string[] GetRolesByUser(int userId, int portalId)
        {
            List<string> names = new List<string>();
            foreach (RoleInfo r in GetUserRoles(portalId, userId, true)) names.Add(r.RoleName);
            return names.ToArray();
        }

        /// <summary>The users of a role of the portal.</summary>
        public RoleInfo GetRoleByName(int portalId, string roleName)
        {
            return DotNetNuke.Common.Utilities.CBO.FillObject<RoleInfo>(Db.Reader("SELECT * FROM {q}Roles WHERE PortalID = ? AND RoleName = ?", portalId, roleName));
        }

        public RoleInfo GetRole(int roleId, int portalId)
        {
            return DotNetNuke.Common.Utilities.CBO.FillObject<RoleInfo>(Db.Reader("SELECT * FROM {q}Roles WHERE RoleID = ?", roleId));
        }

        public void AddUserRole(int portalId, int userId, int roleId, DateTime expiryDate)
        {
            // expiryDate is ignored and a pair that is already present is left unchanged; DNN
            // stores the expiry date with the user's role.
            Db.Execute("INSERT IGNORE INTO {q}UserRoles (UserID, RoleID) VALUES (?, ?)", userId, roleId);
        }
    }

    public class RoleProvider
    {
        private static readonly RoleProvider instance = new RoleProvider();

        public static RoleProvider Instance() { return instance; }

        /// <summary>The members of a role, as UserRoleInfo.</summary>
        public virtual ArrayList GetUserRolesByRoleName(int portalId, string roleName)
        {
            return DotNetNuke.Common.Utilities.CBO.FillCollection(Db.Reader(
                "SELECT r.*, ur.UserID FROM {q}Roles r JOIN {q}UserRoles ur ON ur.RoleID = r.RoleID WHERE r.PortalID = ? AND r.RoleName = ?", portalId, roleName), typeof(UserRoleInfo));
        }
    }
}

namespace DotNetNuke.Security
{
    public enum SecurityAccessLevel { ControlPanel = -3, SkinObject = -2, Anonymous = -1, View = 0, Edit = 1, Admin = 2, Host = 3, ViewPermissions = 4 }

    public class PortalSecurity
    {
        [Flags]
        public enum FilterFlag { MultiLine = 1, NoMarkup = 2, NoScripting = 4, NoSQL = 8, NoAngleBrackets = 16 }

        /// <summary>With NoScripting, script elements, event attributes and javascript: addresses are taken out.</summary>
        public string InputFilter(string userInput, FilterFlag filterType)
        {
            // Only NoScripting has an effect in this stub; MultiLine, NoMarkup, NoSQL and
            // NoAngleBrackets are ignored, whereas DNN applies each flag that is set.
            if (userInput == null || (filterType & FilterFlag.NoScripting) == 0) return userInput;
            string text = System.Text.RegularExpressions.Regex.Replace(userInput, @"<script[^>]*>.*?</script\s*>|<script[^>]*>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);
            text = System.Text.RegularExpressions.Regex.Replace(text, @"\son\w+\s*=\s*(""[^""]*""|'[^']*'|[^\s>]+)", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            return System.Text.RegularExpressions.Regex.Replace(text, "javascript:", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }

        /// <summary>True when the current user holds one of the roles in a ";role;role;" list.</summary>
        public static bool IsInRoles(string roles)
        {
            UserInfo user = UserController.GetCurrentUserInfo();
            // Entries of the form [userid], as GetModulePermissionsByModuleID writes them, are
            // treated here as role names and match only a role of that exact name; DNN's IsInRoles
            // grants them to the user with that id.
            foreach (string role in (roles ?? "").Split(';'))
                if (role != "" && user.IsInRole(role)) return true;
            return user.IsSuperUser;
        }

        public static bool IsInRole(string role)
        {
            return UserController.GetCurrentUserInfo().IsInRole(role);
        }

        public string InputFilter(string userInput, int filterType)
        {
            // Returns the input unchanged whatever the flags; DNN applies the filters the integer
            // selects.
            return userInput;
        }
    }
}

namespace DotNetNuke.Security.Membership
{
    public enum UserLoginStatus { LOGIN_FAILURE = 0, LOGIN_SUCCESS = 1, LOGIN_SUPERUSER = 2, LOGIN_USERLOCKEDOUT = 3, LOGIN_USERNOTAPPROVED = 4 }
}

namespace DotNetNuke.Entities.Host
{
    public class HostSettings
    {
        /// <summary>A host setting's value, or null when it is not set.</summary>
        public static string GetHostSetting(string key)
        {
            object value = Db.Scalar("SELECT SettingValue FROM {q}HostSettings WHERE SettingName = ?", key);
            return value == null ? null : value.ToString();
        }
    }

    public class HostSettingsController
    {
        public void UpdateHostSetting(string settingName, string settingValue)
        {
            Db.Execute("REPLACE INTO {q}HostSettings (SettingName, SettingValue) VALUES (?, ?)", settingName, settingValue);
        }
    }
}

namespace DotNetNuke.Security.Permissions
{
    using System.Text;
    using DotNetNuke.Common.Utilities;

    /// <summary>A kind of permission: its code (SYSTEM_MODULE_DEFINITION, SYSTEM_TAB or a module's own), key and definition (-1: all).</summary>
    [Serializable]
    public class PermissionInfo
    {
        public PermissionInfo() { PermissionID = -1; ModuleDefID = -1; }

        public int PermissionID { get; set; }
        public string PermissionCode { get; set; }
        public int ModuleDefID { get; set; }
        public string PermissionKey { get; set; }
        public string PermissionName { get; set; }
    }

    public class PermissionController
    {
        private const string Columns = "PermissionID, PermissionCode, ModuleDefID, PermissionKey, PermissionName";

        /// <summary>A definition's own permissions and the module permissions every definition has.</summary>
        public ArrayList GetPermissionsByModuleDefID(int moduleDefId)
        {
            return CBO.FillCollection(Db.Reader("SELECT " + Columns + " FROM {q}Permission WHERE ModuleDefID = ? OR (ModuleDefID = -1 AND PermissionCode = 'SYSTEM_MODULE_DEFINITION') ORDER BY PermissionID",
                moduleDefId), typeof(PermissionInfo));
        }

        public ArrayList GetPermissionByCodeAndKey(string permissionCode, string permissionKey)
        {
            return CBO.FillCollection(Db.Reader("SELECT " + Columns + " FROM {q}Permission WHERE PermissionCode = ? AND PermissionKey = ? ORDER BY PermissionID",
                permissionCode, permissionKey), typeof(PermissionInfo));
        }

        public int AddPermission(PermissionInfo permission)
        {
            permission.PermissionID = Db.Insert("INSERT INTO {q}Permission (PermissionCode, ModuleDefID, PermissionKey, PermissionName) VALUES (?, ?, ?, ?)",
                permission.PermissionCode, permission.ModuleDefID, permission.PermissionKey, permission.PermissionName);
            return permission.PermissionID;
        }

        public void UpdatePermission(PermissionInfo permission)
        {
            Db.Execute("UPDATE {q}Permission SET PermissionCode = ?, ModuleDefID = ?, PermissionKey = ?, PermissionName = ? WHERE PermissionID = ?",
                permission.PermissionCode, permission.ModuleDefID, permission.PermissionKey, permission.PermissionName, permission.PermissionID);
        }

        public void DeletePermission(int permissionID)
        {
            Db.Execute("DELETE FROM {q}Permission WHERE PermissionID = ?", permissionID);
        }
    }

    public class FolderPermissionInfo
    {
        public int PermissionID { get; set; }
        public int FolderID { get; set; }
        public string FolderPath { get; set; }
        public int RoleID { get; set; }
        public string RoleName { get; set; }
        public bool AllowAccess { get; set; }
    }

    public class FolderPermissionController
    {
        public int AddFolderPermission(FolderPermissionInfo objFolderPermission)
        {
            return Db.Insert("INSERT INTO {q}FolderPermission (FolderID, PermissionID, RoleID, AllowAccess) VALUES (?, ?, ?, ?)",
                objFolderPermission.FolderID, objFolderPermission.PermissionID, objFolderPermission.RoleID, objFolderPermission.AllowAccess);
        }
    }

    /// <summary>A right on a module, given to a role (UserID -1) or to one user (RoleID -1).</summary>
    [Serializable]
    public class ModulePermissionInfo : PermissionInfo
    {
        public ModulePermissionInfo() { ModulePermissionID = -1; ModuleID = -1; RoleID = -1; UserID = -1; }

        public int ModulePermissionID { get; set; }
        public int ModuleID { get; set; }
        public bool AllowAccess { get; set; }
        public int RoleID { get; set; }
        public string RoleName { get; set; }
        public int UserID { get; set; }
        public string Username { get; set; }

        public override bool Equals(object obj)
        {
            ModulePermissionInfo other = obj as ModulePermissionInfo;
            return other != null && other.ModuleID == ModuleID && other.PermissionID == PermissionID && other.PermissionKey == PermissionKey &&
                other.RoleID == RoleID && other.UserID == UserID && other.AllowAccess == AllowAccess;
        }

        public override int GetHashCode() { return ModuleID ^ (PermissionID << 8) ^ (RoleID << 16) ^ UserID; }
    }

    public class ModulePermissionCollection : CollectionBase
    {
        public ModulePermissionInfo this[int index] { get { return (ModulePermissionInfo)List[index]; } }
        public int Add(ModulePermissionInfo value) { return List.Add(value); }
        public void Remove(ModulePermissionInfo value) { List.Remove(value); }
        public bool Contains(ModulePermissionInfo value) { return List.Contains(value); }
    }

    public class ModulePermissionController
    {
        private const string Select =
            "SELECT mp.ModulePermissionID, mp.ModuleID, IFNULL(mp.PermissionID, -1) AS PermissionID, IFNULL(p.PermissionCode, 'SYSTEM_MODULE_DEFINITION') AS PermissionCode, " +
            "IFNULL(p.ModuleDefID, -1) AS ModuleDefID, mp.PermissionKey, IFNULL(p.PermissionName, mp.PermissionKey) AS PermissionName, mp.AllowAccess, mp.RoleID, " +
            "IFNULL(r.RoleName, CASE mp.RoleID WHEN -1 THEN 'All Users' ELSE '' END) AS RoleName, mp.UserID, IFNULL(u.Username, '') AS Username " +
            "FROM {q}ModulePermission mp LEFT JOIN {q}Permission p ON p.PermissionID = mp.PermissionID LEFT JOIN {q}Roles r ON r.RoleID = mp.RoleID " +
            "LEFT JOIN {q}Users u ON u.UserID = mp.UserID ";

        public ModulePermissionCollection GetModulePermissionsCollectionByModuleID(int moduleID, int tabId)
        {
            ModulePermissionCollection permissions = new ModulePermissionCollection();
            foreach (ModulePermissionInfo p in CBO.FillCollection(Db.Reader(Select + "WHERE mp.ModuleID = ? ORDER BY mp.ModulePermissionID", moduleID), typeof(ModulePermissionInfo)))
                permissions.Add(p);
            return permissions;
        }

        /// <summary>The roles given a permission, as ";role;role;".</summary>
        public string GetModulePermissions(ModulePermissionCollection modulePermissions, string permissionKey)
        {
            StringBuilder roles = new StringBuilder(";");
            foreach (ModulePermissionInfo p in modulePermissions)
                if (p.AllowAccess && p.PermissionKey == permissionKey && p.UserID < 0 && !string.IsNullOrEmpty(p.RoleName)) roles.Append(p.RoleName).Append(';');
            return roles.ToString();
        }

        /// <summary>Whether the current user may edit the module's content, as the host lets him into its edit controls.</summary>
        public static bool CanEditModuleContent(ModuleInfo module)
        {
            return ModuleController.CanEdit(module, UserController.GetCurrentUserInfo());
        }

        /// <summary>Whether the current user holds the permission on the module, through a role or as a user.</summary>
        public static bool HasModulePermission(ModulePermissionCollection modulePermissions, string permissionKey)
        {
            UserInfo user = UserController.GetCurrentUserInfo();
            if (user.IsSuperUser) return true;
            foreach (ModulePermissionInfo p in modulePermissions)
            {
                if (!p.AllowAccess || p.PermissionKey != permissionKey) continue;
                if (p.UserID >= 0 ? p.UserID == user.UserID : user.IsInRole(p.RoleName)) return true;
            }
            return false;
        }

        /// <summary>The roles and users given a key on a module, as ";role;[userid];".</summary>
        public string GetModulePermissionsByModuleID(DotNetNuke.Entities.Modules.ModuleInfo module, string permissionKey)
        {
            string roles = ";";
            foreach (ModulePermissionInfo p in GetModulePermissionsCollectionByModuleID(module.ModuleID, module.TabID))
            {
                if (!p.AllowAccess || !string.Equals(p.PermissionKey, permissionKey, StringComparison.OrdinalIgnoreCase)) continue;
                if (p.UserID > -1) roles += "[" + p.UserID + "];";
                else if (p.RoleID == -1) roles += "All Users;";
                else if (p.RoleID == -3) roles += "Unauthenticated Users;";
                else if (!string.IsNullOrEmpty(p.RoleName)) roles += p.RoleName + ";";
            }
            return roles;
        }

        public int AddModulePermission(ModulePermissionInfo permission)
        {
            permission.ModulePermissionID = Db.Insert("INSERT INTO {q}ModulePermission (ModuleID, PermissionKey, RoleID, PermissionID, AllowAccess, UserID) VALUES (?, ?, ?, ?, ?, ?)",
                permission.ModuleID, permission.PermissionKey, permission.RoleID, permission.PermissionID, permission.AllowAccess, permission.UserID);
            return permission.ModulePermissionID;
        }

        public void DeleteModulePermission(int modulePermissionID)
        {
            Db.Execute("DELETE FROM {q}ModulePermission WHERE ModulePermissionID = ?", modulePermissionID);
        }

        /// <summary>Replaces the module's permissions by those of the collection.</summary>
        public void SaveModulePermissions(int moduleId, ModulePermissionCollection permissions)
        {
            Db.Execute("DELETE FROM {q}ModulePermission WHERE ModuleID = ?", moduleId);
            foreach (ModulePermissionInfo p in permissions)
            {
                p.ModuleID = moduleId;
                AddModulePermission(p);
            }
        }
    }

    /// <summary>A right on a page, given to a role (UserID -1) or to one user.</summary>
    public class TabPermissionInfo : PermissionInfo
    {
        public TabPermissionInfo() { TabPermissionID = -1; TabID = -1; RoleID = -1; UserID = -1; }

        public int TabPermissionID { get; set; }
        public int TabID { get; set; }
        public bool AllowAccess { get; set; }
        public int RoleID { get; set; }
        public string RoleName { get; set; }
        public int UserID { get; set; }
        public string Username { get; set; }

        public override bool Equals(object obj)
        {
            TabPermissionInfo other = obj as TabPermissionInfo;
            return other != null && other.TabID == TabID && other.PermissionID == PermissionID && other.RoleID == RoleID && other.UserID == UserID && other.AllowAccess == AllowAccess;
        }

        public override int GetHashCode() { return TabID ^ (PermissionID << 8) ^ (RoleID << 16) ^ UserID; }
    }

    public class TabPermissionCollection : CollectionBase
    {
        public TabPermissionInfo this[int index] { get { return (TabPermissionInfo)List[index]; } }
        public int Add(TabPermissionInfo value) { return List.Add(value); }
        public void Remove(TabPermissionInfo value) { List.Remove(value); }
        public bool Contains(TabPermissionInfo value) { return List.Contains(value); }
    }

    public class TabPermissionController
    {
        public TabPermissionCollection GetTabPermissionsCollectionByTabID(int tabId, int portalId)
        {
            TabPermissionCollection permissions = new TabPermissionCollection();
            foreach (TabPermissionInfo p in CBO.FillCollection(Db.Reader(
                "SELECT tp.TabPermissionID, tp.TabID, tp.PermissionID, p.PermissionCode, p.ModuleDefID, p.PermissionKey, p.PermissionName, tp.AllowAccess, tp.RoleID, " +
                "IFNULL(r.RoleName, CASE tp.RoleID WHEN -1 THEN 'All Users' ELSE '' END) AS RoleName, tp.UserID, IFNULL(u.Username, '') AS Username " +
                "FROM {q}TabPermission tp JOIN {q}Permission p ON p.PermissionID = tp.PermissionID LEFT JOIN {q}Roles r ON r.RoleID = tp.RoleID LEFT JOIN {q}Users u ON u.UserID = tp.UserID " +
                "WHERE tp.TabID = ? ORDER BY tp.TabPermissionID", tabId), typeof(TabPermissionInfo)))
                permissions.Add(p);
            return permissions;
        }

        public int AddTabPermission(TabPermissionInfo permission)
        {
            permission.TabPermissionID = Db.Insert("INSERT INTO {q}TabPermission (TabID, PermissionID, RoleID, UserID, AllowAccess) VALUES (?, ?, ?, ?, ?)",
                permission.TabID, permission.PermissionID, permission.RoleID, permission.UserID, permission.AllowAccess);
            return permission.TabPermissionID;
        }

        public void DeleteTabPermission(int tabPermissionID)
        {
            Db.Execute("DELETE FROM {q}TabPermission WHERE TabPermissionID = ?", tabPermissionID);
        }

        /// <summary>Whether the user may see the page: open to all unless VIEW rights are set on it.</summary>
        public static bool CanViewPage(TabInfo tab, UserInfo user)
        {
            if (user.IsSuperUser || user.IsInRole("Administrators")) return true;
            bool restricted = false;
            foreach (TabPermissionInfo p in tab.TabPermissions)
            {
                if (p.PermissionKey != "VIEW" || p.PermissionCode != "SYSTEM_TAB" || !p.AllowAccess) continue;
                restricted = true;
                if (p.UserID >= 0 ? p.UserID == user.UserID : p.RoleID == DotNetNuke.Common.Globals.glbRoleAllUsers || user.IsInRole(p.RoleName)) return true;
            }
            return !restricted;
        }
    }
}
