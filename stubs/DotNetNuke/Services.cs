// Stand-in for DNN's services: localization from .resx files, exception logging, token replacement,
// the scheduler's client base and search items.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;
using DotNetNuke.Data;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;

namespace DotNetNuke.Services.Localization
{
    public enum CultureDropDownTypes { DisplayName, EnglishName, Lcid, Name, NativeName, TwoLetterIsoCode, ThreeLetterIsoCode }

    public class Locale
    {
        public string Code { get; set; }
        public string Text { get; set; }
    }

    public class LocaleCollection : System.Collections.Specialized.NameObjectCollectionBase
    {
        public Locale this[string key] { get { return (Locale)BaseGet(key); } }
        public void Add(string key, Locale value) { BaseAdd(key, value); }
        public object[] AllValues { get { return BaseGetAllValues(); } }
    }

    public class Localization
    {
        public const string LocalResourceDirectory = "App_LocalResources";
        // DNN keeps it in App_GlobalResources, which ASP.NET would compile (and hangs doing so on Mono): the stand-in keeps it in Resources
        public const string SharedResourceFile = "~/Resources/SharedResources.resx";

        /// <summary>The languages enabled on the site (en-US is the portal's default).</summary>
        public static readonly string[] EnabledLocales = { "en-US", "de-DE" };

        public static string CurrentCulture { get { return System.Threading.Thread.CurrentThread.CurrentCulture.Name; } }

        /// <summary>The languages in addresses: the stand-in passes the language as a parameter, not in the path.</summary>
        public static bool UseLanguageInUrl() { return false; }

        public static LocaleCollection GetSupportedLocales()
        {
            LocaleCollection locales = new LocaleCollection();
            foreach (string name in EnabledLocales) locales.Add(name, new Locale { Code = name, Text = new CultureInfo(name).NativeName });
            return locales;
        }

        /// <summary>A resource file named by the code, in App_LocalResources beside the control.</summary>
        public static string GetResourceFile(Control ctrl, string fileName)
        {
            return ctrl.TemplateSourceDirectory + "/" + LocalResourceDirectory + "/" + fileName;
        }

        public static string GetString(string key)
        {
            return GetString(key, SharedResourceFile);
        }

        /// <summary>A key's value from a .resx file (".Text" is added to a key without a dot); "" when it has none.</summary>
        public static string GetString(string key, string resourceFile)
        {
            if (string.IsNullOrEmpty(key)) return "";
            if (key.IndexOf('.') < 0) key += ".Text";
            string value = Lookup(key, resourceFile);
            if (value == null && resourceFile != SharedResourceFile) value = Lookup(key, SharedResourceFile);
            return value ?? "";
        }

        public static string GetString(string key, string resourceFile, string language)
        {
            return GetString(key, resourceFile);
        }

        private static string Lookup(string key, string resourceFile)
        {
            if (string.IsNullOrEmpty(resourceFile)) return null;
            string file = resourceFile.EndsWith(".resx", StringComparison.OrdinalIgnoreCase) ? resourceFile : resourceFile + ".resx";
            string culture = CurrentCulture;
            if (culture != "en-US")
            {
                string localized = LookupFile(key, file.Substring(0, file.Length - 5) + "." + culture + ".resx");
                if (localized != null) return localized;
            }
            return LookupFile(key, file);
        }

        private static string LookupFile(string key, string file)
        {
            Hashtable values = Load(file);
            return values == null ? null : (string)values[key];
        }

        private static Hashtable Load(string file)
        {
            string cacheKey = "resx:" + file.ToLowerInvariant();
            object cached = HttpRuntime.Cache[cacheKey];
            if (cached != null) return cached as Hashtable;
            string path = file.StartsWith("~") || file.StartsWith("/") ? HostingEnvironment.MapPath(file.StartsWith("/") && DotNetNuke.Common.Globals.ApplicationPath != "" && !file.StartsWith(DotNetNuke.Common.Globals.ApplicationPath) ? "~" + file : file) : file;
            Hashtable values = null;
            if (path != null && File.Exists(path))
            {
                values = new Hashtable(StringComparer.OrdinalIgnoreCase);
                XmlDocument doc = new XmlDocument();
                doc.Load(path);
                foreach (XmlElement data in doc.SelectNodes("/root/data"))
                {
                    XmlNode v = data.SelectSingleNode("value");
                    values[data.GetAttribute("name")] = v == null ? "" : v.InnerText;
                }
            }
            HttpRuntime.Cache.Insert(cacheKey, (object)values ?? "none");
            return values;
        }

        /// <summary>The enabled languages by code.</summary>
        public static Dictionary<string, Locale> GetEnabledLocales()
        {
            Dictionary<string, Locale> locales = new Dictionary<string, Locale>(StringComparer.OrdinalIgnoreCase);
            foreach (string name in EnabledLocales) locales[name] = new Locale { Code = name, Text = new CultureInfo(name).DisplayName };
            return locales;
        }

        /// <summary>A control's title from its resource file (ControlTitle_&lt;key&gt;), else the title it was registered with.</summary>
        public static string LocalizeControlTitle(string controlTitle, string controlSrc, string subFolder)
        {
            string src = "~/" + (controlSrc ?? "").TrimStart('~', '/');
            string file = src.Substring(0, src.LastIndexOf('/') + 1) + LocalResourceDirectory + "/" + src.Substring(src.LastIndexOf('/') + 1);
            string title = GetString("ControlTitle_" + (subFolder ?? "").ToLowerInvariant() + ".Text", file);
            return title != "" ? title : controlTitle;
        }

        public static void LocalizeDataGrid(ref DataGrid grid, string resourceFile)
        {
            foreach (DataGridColumn column in grid.Columns)
            {
                if (string.IsNullOrEmpty(column.HeaderText)) continue;
                string text = GetString(column.HeaderText + ".Header", resourceFile);
                if (text != "") column.HeaderText = text;
            }
        }

        public static void LoadCultureDropDownList(DropDownList list, CultureDropDownTypes displayType, string selectedValue)
        {
            list.Items.Clear();
            foreach (string name in EnabledLocales)
            {
                CultureInfo c = new CultureInfo(name);
                string text = displayType == CultureDropDownTypes.EnglishName ? c.EnglishName : displayType == CultureDropDownTypes.NativeName ? c.NativeName : displayType == CultureDropDownTypes.Name ? c.Name : c.DisplayName;
                list.Items.Add(new ListItem(text, name));
            }
            ListItem selected = list.Items.FindByValue(selectedValue);
            if (selected != null) selected.Selected = true;
        }
    }
}

namespace DotNetNuke.Services.Localization
{
    /// <summary>The portal's languages: the current one is the thread's culture.</summary>
    public class LocaleController
    {
        public Locale GetCurrentLocale(int portalId)
        {
            return new Locale { Code = Localization.CurrentCulture };
        }
    }
}

namespace DotNetNuke.Services.Log.EventLog
{
    public class EventLogController
    {
        public enum EventLogType { ADMIN_ALERT, HOST_ALERT, GENERAL_EXCEPTION, MODULE_CREATED, MODULE_UPDATED }

        /// <summary>Logs an event of a module (or any object) in the host's event log.</summary>
        public void AddLog(object objCBO, PortalSettings portalSettings, int userID, string userName, EventLogType logType)
        {
            ModuleInfo module = objCBO as ModuleInfo;
            string properties = module != null ? "ModuleID: " + module.ModuleID + ", ModuleTitle: " + module.ModuleTitle + ", TabID: " + module.TabID : Convert.ToString(objCBO);
            Db.Execute("INSERT INTO {q}EventLog (LogTypeKey, LogCreateDate, LogProperties) VALUES (?, NOW(), ?)", logType.ToString(), "UserID: " + userID + ", " + properties);
        }
    }

    public class LogInfo
    {
        private readonly System.Text.StringBuilder properties = new System.Text.StringBuilder();

        public string LogTypeKey { get; set; }
        public int LogUserID { get; set; }
        public string LogUserName { get; set; }
        public bool BypassBuffering { get; set; }
        public string LogProperties { get { return properties.ToString(); } }

        public void AddProperty(string propertyName, string propertyValue)
        {
            properties.Append(propertyName).Append(": ").Append(propertyValue).Append("\n");
        }
    }

    /// <summary>Writes log entries to the host's EventLog table.</summary>
    public class LogController
    {
        public void AddLog(LogInfo logInfo)
        {
            Db.Execute("INSERT INTO {q}EventLog (LogTypeKey, LogCreateDate, LogProperties) VALUES (?, NOW(), ?)", logInfo.LogTypeKey ?? "", logInfo.LogProperties);
        }
    }
}

namespace DotNetNuke.Services.Exceptions
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class Exceptions
    {
        /// <summary>Writes the exception to the event log table and to standard error.</summary>
        public static void LogException(Exception exc)
        {
            Console.Error.WriteLine(exc);
            try { Db.Execute("INSERT INTO {q}EventLog (LogTypeKey, LogCreateDate, LogProperties) VALUES ('GENERAL_EXCEPTION', NOW(), ?)", exc.ToString()); }
            catch (Exception) { }
        }

        public static void ProcessModuleLoadException(Control ctrl, Exception exc)
        {
            ProcessModuleLoadException(ctrl, exc, true);
        }

        public static void ProcessModuleLoadException(Control ctrl, Exception exc, bool displayErrorMessage)
        {
            if (exc is System.Threading.ThreadAbortException) return;
            LogException(exc);
            if (displayErrorMessage && ctrl != null)
                ctrl.Controls.Add(new LiteralControl("<div class=\"NormalRed\">A critical error has occurred. " + HttpUtility.HtmlEncode(exc.Message) + "</div>"));
        }

        public static void ProcessModuleLoadException(PortalModuleBase ctrl, Exception exc)
        {
            ProcessModuleLoadException((Control)ctrl, exc, true);
        }

        public static void ProcessModuleLoadException(string friendlyMessage, Control ctrl, Exception exc)
        {
            ProcessModuleLoadException(ctrl, exc, true);
        }

        public static void ProcessModuleLoadException(string friendlyMessage, Control ctrl, Exception exc, bool displayErrorMessage)
        {
            ProcessModuleLoadException(ctrl, exc, displayErrorMessage);
        }

        public static void ProcessPageLoadException(Exception exc)
        {
            LogException(exc);
            throw new HttpException(500, exc.Message, exc);
        }
    }
}

namespace DotNetNuke.Services.Tokens
{
    public enum Scope { NoSettings = 0, Configuration = 1, DefaultSettings = 2, SystemMessages = 3, Debug = 4 }

    /// <summary>Replaces [Object:Property] tokens with the values of the portal, page, module, user and date.</summary>
    public class TokenReplace
    {
        private readonly Dictionary<string, object> sources = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public TokenReplace(Scope accessLevel) : this(accessLevel, CultureInfo.CurrentCulture.Name, PortalController.GetCurrentPortalSettings(), UserController.GetCurrentUserInfo(), -1) { }

        /// <summary>The user the [User:…] and [Profile:…] tokens show.</summary>
        public UserInfo User
        {
            get { return (UserInfo)sources["User"]; }
            set { sources["User"] = value; sources["Profile"] = value == null ? null : value.Profile; }
        }

        /// <summary>The user who looks at the text.</summary>
        public UserInfo AccessingUser { get; set; }

        public TokenReplace() : this(Scope.DefaultSettings, CultureInfo.CurrentCulture.Name, PortalController.GetCurrentPortalSettings(), UserController.GetCurrentUserInfo(), -1) { }

        public TokenReplace(Scope accessLevel, string language, PortalSettings portalSettings, UserInfo user, int moduleId)
        {
            sources["Portal"] = portalSettings;
            sources["Tab"] = portalSettings == null ? null : portalSettings.ActiveTab;
            sources["User"] = user;
            sources["Profile"] = user == null ? null : user.Profile;
            sources["Culture"] = new CultureInfo(string.IsNullOrEmpty(language) ? "en-US" : language);
            if (moduleId > -1 && portalSettings != null && portalSettings.ActiveTab != null)
                sources["Module"] = new ModuleController().GetModule(moduleId, portalSettings.ActiveTab.TabID) ?? new ModuleInfo { ModuleID = moduleId };
        }

        public string ReplaceEnvironmentTokens(string sourceText)
        {
            if (string.IsNullOrEmpty(sourceText)) return sourceText;
            return Regex.Replace(sourceText, @"\[(\w+):(\w+)(?:\|([^\]]*))?\]", m =>
            {
                string obj = m.Groups[1].Value, prop = m.Groups[2].Value, format = m.Groups[3].Value;
                object value;
                if (obj.Equals("DateTime", StringComparison.OrdinalIgnoreCase) && prop.Equals("Now", StringComparison.OrdinalIgnoreCase)) value = DateTime.Now;
                else
                {
                    object source;
                    if (!sources.TryGetValue(obj, out source) || source == null) return m.Value;
                    PropertyInfo p = source.GetType().GetProperty(prop, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                    if (p == null || p.GetIndexParameters().Length > 0) return m.Value;
                    value = p.GetValue(source, null);
                }
                IFormattable f = value as IFormattable;
                return f != null && format != "" ? f.ToString(format, CultureInfo.CurrentCulture) : Convert.ToString(value, CultureInfo.CurrentCulture);
            });
        }

        public string ReplaceEnvironmentTokens(string sourceText, ModuleInfo module)
        {
            return ReplaceEnvironmentTokens(sourceText);
        }
    }
}

namespace DotNetNuke.Services.Scheduling
{
    public class ScheduleItem
    {
        public int ScheduleID { get; set; }
        public string TypeFullName { get; set; }
        public string FriendlyName { get; set; }
        public bool Enabled { get; set; }
        public int TimeLapse { get; set; }
        public string TimeLapseMeasurement { get; set; }
        public int RetryTimeLapse { get; set; }
        public string RetryTimeLapseMeasurement { get; set; }
        public int RetainHistoryNum { get; set; }
        public string AttachToEvent { get; set; }
        public bool CatchUpEnabled { get; set; }
        public string ObjectDependencies { get; set; }
        public string Servers { get; set; }
    }

    /// <summary>The schedule's store: the host's Schedule table (the host page runs an item on request).</summary>
    public class SchedulingProvider
    {
        private static readonly SchedulingProvider instance = new SchedulingProvider();

        public static SchedulingProvider Instance() { return instance; }

        public ScheduleItem GetSchedule(string typeFullName, string server)
        {
            return DotNetNuke.Common.Utilities.CBO.FillObject<ScheduleItem>(Db.Reader("SELECT * FROM {q}Schedule WHERE TypeFullName = ? ORDER BY ScheduleID LIMIT 1", typeFullName));
        }

        public int AddSchedule(ScheduleItem item)
        {
            return Db.Insert("INSERT INTO {q}Schedule (TypeFullName, TimeLapse, TimeLapseMeasurement, RetryTimeLapse, RetryTimeLapseMeasurement, RetainHistoryNum, AttachToEvent, CatchUpEnabled, Enabled, ObjectDependencies, Servers, FriendlyName) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                item.TypeFullName, item.TimeLapse, item.TimeLapseMeasurement ?? "d", item.RetryTimeLapse, item.RetryTimeLapseMeasurement ?? "d", item.RetainHistoryNum, item.AttachToEvent ?? "",
                item.CatchUpEnabled, item.Enabled, item.ObjectDependencies ?? "", item.Servers, item.FriendlyName);
        }

        public void DeleteSchedule(ScheduleItem item)
        {
            Db.Execute("DELETE FROM {q}Schedule WHERE ScheduleID = ?", item.ScheduleID);
        }
    }

    public class ScheduleHistoryItem : ScheduleItem
    {
        private readonly System.Text.StringBuilder notes = new System.Text.StringBuilder();

        public ScheduleHistoryItem() { }

        public ScheduleHistoryItem(ScheduleItem item)
        {
            ScheduleID = item.ScheduleID; TypeFullName = item.TypeFullName; FriendlyName = item.FriendlyName; Enabled = item.Enabled;
        }

        public int ScheduleHistoryID { get; set; }
        public bool Succeeded { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public string LogNotes { get { return notes.ToString(); } set { notes.Length = 0; notes.Append(value); } }

        public void AddLogNote(string notes)
        {
            this.notes.Append(notes);
        }
    }

    /// <summary>Base of a scheduled task; the host creates it with its history item and calls DoWork.</summary>
    public abstract class SchedulerClient
    {
        protected SchedulerClient() { ScheduleHistoryItem = new ScheduleHistoryItem(); }

        public ScheduleHistoryItem ScheduleHistoryItem { get; set; }
        public string SchedulerEventGUID { get; set; }
        public string ProcessMethod { get; set; }
        public string Status { get; set; }
        public int ThreadID { get { return System.Threading.Thread.CurrentThread.ManagedThreadId; } }

        public abstract void DoWork();

        public void Started() { Status = "Started"; }
        public void Progressing() { Status = "Progressing"; }
        public void Completed() { Status = "Completed"; }

        public void Errored(ref Exception objException)
        {
            Status = "Errored";
            ScheduleHistoryItem.Succeeded = false;
            ScheduleHistoryItem.AddLogNote(objException.Message);
            DotNetNuke.Services.Exceptions.Exceptions.LogException(objException);
        }
    }
}

namespace DotNetNuke.Services.Search
{
    public class SearchItemInfo
    {
        public SearchItemInfo() { }

        public SearchItemInfo(string title, string description, int author, DateTime pubDate, int moduleID, string searchKey, string content)
            : this(title, description, author, pubDate, moduleID, searchKey, content, "", -1) { }

        public SearchItemInfo(string title, string description, int author, DateTime pubDate, int moduleID, string searchKey, string content, string guid)
            : this(title, description, author, pubDate, moduleID, searchKey, content, guid, -1) { }

        public SearchItemInfo(string title, string description, int author, DateTime pubDate, int moduleID, string searchKey, string content, int image)
            : this(title, description, author, pubDate, moduleID, searchKey, content, "", image) { }

        public SearchItemInfo(string title, string description, int author, DateTime pubDate, int moduleID, string searchKey, string content, string guid, int image)
        {
            Title = title; Description = description; Author = author; PubDate = pubDate; ModuleId = moduleID;
            SearchKey = searchKey; Content = content; GUID = guid; ImageFileId = image;
        }

        public int SearchItemId { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public int Author { get; set; }
        public DateTime PubDate { get; set; }
        public int ModuleId { get; set; }
        public string SearchKey { get; set; }
        public string Content { get; set; }
        public string GUID { get; set; }
        public int ImageFileId { get; set; }
        public int HitCount { get; set; }
    }

    public class SearchItemInfoCollection : CollectionBase
    {
        public SearchItemInfo this[int index] { get { return (SearchItemInfo)List[index]; } }
        public int Add(SearchItemInfo item) { return List.Add(item); }
        public void AddRange(SearchItemInfoCollection items) { foreach (SearchItemInfo i in items) Add(i); }
    }
}
