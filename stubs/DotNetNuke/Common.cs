// Stand-in for DNN's common helpers (DotNetNuke.Common, DotNetNuke.Common.Utilities).
using System;
using System.Collections;
using System.Data;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.UI.WebControls;

namespace DotNetNuke.Common
{
    /// <summary>
    /// Imitates DNN's shared helpers. Globals builds page addresses and page lists.
    /// Common.Utilities holds the null values, the reflection-based mapping from a data reader to
    /// objects, and cache, HTML and file helpers built on ASP.NET's runtime cache and on the disk.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class Globals
    {
        public enum PerformanceSettings { NoCaching = 0, LightCaching = 1, ModerateCaching = 3, HeavyCaching = 6 }

        /// <summary>
        /// This stub always returns NoCaching, whereas DNN reads the performance setting from the
        /// host settings, so code that branches on it only ever takes the no-caching path here.
        /// </summary>
        public static PerformanceSettings PerformanceSetting { get { return PerformanceSettings.NoCaching; } }

        /// <summary>The application's virtual path without a trailing slash ("" at the root).</summary>
        public static string ApplicationPath
        {
            get { string p = HttpRuntime.AppDomainAppVirtualPath ?? "/"; return p == "/" ? "" : p; }
        }

        public static string ApplicationMapPath { get { return HttpRuntime.AppDomainAppPath.TrimEnd('/', '\\'); } }

        public static string HostPath { get { return ApplicationPath + "/Portals/_default/"; } }

        public static string NavigateURL()
        {
            DotNetNuke.Entities.Portals.PortalSettings ps = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings();
            return NavigateURL(ps.ActiveTab.TabID);
        }

        public static string NavigateURL(int tabID)
        {
            return NavigateURL(tabID, "");
        }

        public static string NavigateURL(string controlKey)
        {
            DotNetNuke.Entities.Portals.PortalSettings ps = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings();
            return NavigateURL(ps.ActiveTab.TabID, controlKey);
        }

        public static string NavigateURL(string controlKey, params string[] additionalParameters)
        {
            DotNetNuke.Entities.Portals.PortalSettings ps = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings();
            return NavigateURL(ps.ActiveTab.TabID, controlKey, additionalParameters);
        }

        /// <summary>
        /// This gives a plain Default.aspx?tabid=…&amp;ctl=… query address. DNN passes the address
        /// through its friendly-URL provider, so addresses built here never take DNN's rewritten
        /// path form.
        /// </summary>
        public static string NavigateURL(int tabID, string controlKey, params string[] additionalParameters)
        {
            string url = ApplicationPath + "/Default.aspx?tabid=" + tabID;
            if (!string.IsNullOrEmpty(controlKey)) url += "&ctl=" + controlKey;
            foreach (string p in additionalParameters ?? new string[0])
                if (!string.IsNullOrEmpty(p)) url += "&" + p;
            return url;
        }

        /// <summary>The role id and name DNN gives every user.</summary>
        public const int glbRoleAllUsers = -1;
        public const string glbRoleAllUsersName = "All Users";

        public static DotNetNuke.Entities.Portals.PortalSettings GetPortalSettings()
        {
            return DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings();
        }

        public static string AddHTTP(string url)
        {
            if (string.IsNullOrEmpty(url) || url.StartsWith("http://") || url.StartsWith("https://") || url.StartsWith("mailto:")) return url;
            return "http://" + url;
        }

        /// <summary>The application-relative address of a page.</summary>
        public static string ApplicationURL(int tabID)
        {
            return "~/Default.aspx?tabid=" + tabID;
        }

        /// <summary>The portal's pages for a list, the "none" entries first as asked (TabID -1).</summary>
        public static ArrayList GetPortalTabs(ArrayList objDesktopTabs, int currentTab, bool includeNoneSpecified, bool includeNoneAvailable, bool includeHidden, bool includeDeleted, bool includeURL)
        {
            ArrayList tabs = new ArrayList();
            if (includeNoneSpecified) tabs.Add(new DotNetNuke.Entities.Tabs.TabInfo { TabID = -1, TabName = "<None Specified>" });
            foreach (DotNetNuke.Entities.Tabs.TabInfo tab in objDesktopTabs)
                if (tab.TabID != currentTab && (includeHidden || tab.IsVisible) && (includeDeleted || !tab.IsDeleted)) tabs.Add(tab);
            if (includeNoneAvailable && tabs.Count == 0) tabs.Add(new DotNetNuke.Entities.Tabs.TabInfo { TabID = -1, TabName = "<None Available>" });
            return tabs;
        }

        public static string CreateValidID(string inputValue)
        {
            string id = Regex.Replace(inputValue ?? "", "[^A-Za-z0-9_]", "_");
            return id.Length > 0 && char.IsDigit(id[0]) ? "_" + id : id;
        }

        public static string ResolveUrl(string url)
        {
            return url.StartsWith("~") ? ApplicationPath + url.Substring(1) : url;
        }

        /// <summary>The host's settings (SMTP and others) from its HostSettings table.</summary>
        public static Hashtable HostSettings
        {
            get { return DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings().HostSettings; }
        }

        /// <summary>The site's address without the scheme: host, port and application path.</summary>
        public static string GetDomainName(HttpRequest request)
        {
            return request.Url.Authority + ApplicationPath;
        }

        /// <summary>The stand-in has no friendly URLs: the page's address is the path itself, resolved.</summary>
        public static string FriendlyUrl(DotNetNuke.Entities.Tabs.TabInfo tab, string path, string pageName)
        {
            return ResolveUrl(path);
        }

        public static string FriendlyUrl(DotNetNuke.Entities.Tabs.TabInfo tab, string path)
        {
            return ResolveUrl(path);
        }

        /// <summary>
        /// The address of a link: a page id, "FileID=n" (the file under the portal's home folder) or an
        /// address. The stand-in keeps no click log, so the link is given directly.
        /// </summary>
        public static string LinkClick(string link, int tabId, int moduleId, bool trackClicks)
        {
            int id;
            if (string.IsNullOrEmpty(link)) return "";
            if (int.TryParse(link, out id)) return NavigateURL(id);
            if (link.StartsWith("FileID=", StringComparison.OrdinalIgnoreCase) && int.TryParse(link.Substring(7), out id))
            {
                DotNetNuke.Entities.Portals.PortalSettings ps = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings();
                DotNetNuke.Services.FileSystem.FileInfo file = new DotNetNuke.Services.FileSystem.FileController().GetFileById(id, ps.PortalId);
                return file == null ? "" : ps.HomeDirectory + file.Folder + file.FileName;
            }
            return ResolveUrl(link);
        }

        /// <summary>The portal's pages; with noneSpecified a first entry "&lt;None Specified&gt;" (TabID -1).</summary>
        public static ArrayList GetPortalTabs(int portalId, bool noneSpecified, bool hidden, bool deleted, bool url, bool checkAuthorised)
        {
            return new ArrayList(DotNetNuke.Entities.Tabs.TabController.GetPortalTabs(portalId, -1, noneSpecified, "<None Specified>", hidden, deleted, url, checkAuthorised, false));
        }

        /// <summary>The element of the given name in an XML content string (the root when it is that element).</summary>
        public static System.Xml.XmlNode GetContent(string content, string contentType)
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(content);
            return doc.DocumentElement.Name == contentType ? doc.DocumentElement : doc.DocumentElement.SelectSingleNode(contentType);
        }

        /// <summary>The files of a portal folder whose extension is in the list ("xml" or "jpg,gif").</summary>
        public static ArrayList GetFileList(int portalId, string strExtensions, bool noneSpecified, string folder)
        {
            ArrayList list = new ArrayList();
            if (noneSpecified) list.Add(new FileItem("", "<None Specified>"));
            DotNetNuke.Services.FileSystem.FolderInfo f = new DotNetNuke.Services.FileSystem.FolderController().GetFolder(portalId, folder, false);
            if (f == null) return list;
            string dir = System.IO.Path.Combine(new DotNetNuke.Entities.Portals.PortalController().GetPortal(portalId).HomeDirectoryMapPath, f.FolderPath);
            string[] extensions = (strExtensions ?? "").ToLowerInvariant().Split(',');
            foreach (string file in System.IO.Directory.GetFiles(dir))
            {
                string ext = System.IO.Path.GetExtension(file).TrimStart('.').ToLowerInvariant();
                if (strExtensions == "" || Array.IndexOf(extensions, ext) >= 0)
                    list.Add(new FileItem(System.IO.Path.GetFileName(file), System.IO.Path.GetFileName(file)));
            }
            return list;
        }
    }

    public class FileItem
    {
        public FileItem(string value, string text) { Value = value; Text = text; }

        public string Value { get; set; }
        public string Text { get; set; }
    }
}

namespace DotNetNuke.Common.Utilities
{
    public class Null
    {
        public static int NullInteger { get { return -1; } }
        public static short NullShort { get { return -1; } }
        public static double NullDouble { get { return double.MinValue; } }
        public static decimal NullDecimal { get { return decimal.MinValue; } }
        public static DateTime NullDate { get { return DateTime.MinValue; } }
        public static string NullString { get { return ""; } }
        public static bool NullBoolean { get { return false; } }
        public static Guid NullGuid { get { return Guid.Empty; } }

        public static bool IsNull(object value)
        {
            if (value == null || value == DBNull.Value) return true;
            if (value is int) return (int)value == NullInteger;
            if (value is short) return (short)value == NullShort;
            if (value is DateTime) return ((DateTime)value).Date == NullDate.Date;
            if (value is string) return (string)value == NullString;
            if (value is double) return (double)value == NullDouble;
            if (value is decimal) return (decimal)value == NullDecimal;
            if (value is Guid) return (Guid)value == NullGuid;
            if (value is IntPtr) return (IntPtr)value == IntPtr.Zero;
            return false;
        }

        public static object SetNull(Type type)
        {
            if (type == typeof(int)) return NullInteger;
            if (type == typeof(short)) return NullShort;
            if (type == typeof(DateTime)) return NullDate;
            if (type == typeof(string)) return NullString;
            if (type == typeof(bool)) return NullBoolean;
            if (type == typeof(double)) return NullDouble;
            if (type == typeof(decimal)) return NullDecimal;
            if (type == typeof(Guid)) return NullGuid;
            return type.IsValueType ? Activator.CreateInstance(type) : null;
        }

        /// <summary>The value, or the null value of the field's type when the value is DBNull.</summary>
        public static object SetNull(object objValue, object objField)
        {
            if (objValue != DBNull.Value) return objValue;
            if (objField is int) return NullInteger;
            if (objField is short) return NullShort;
            if (objField is DateTime) return NullDate;
            if (objField is string || objField == null) return NullString;
            if (objField is bool) return NullBoolean;
            if (objField is double) return NullDouble;
            if (objField is decimal) return NullDecimal;
            if (objField is Guid) return NullGuid;
            return null;
        }

        public static object GetNull(object field, object dbNull)
        {
            return IsNull(field) ? dbNull : field;
        }
    }

    /// <summary>Fills objects from a data reader: each column goes to the property of the same name.</summary>
    public class CBO
    {
        public static object FillObject(IDataReader dr, Type objType)
        {
            try { return dr.Read() ? CreateObject(dr, objType) : null; }
            finally { dr.Close(); }
        }

        public static ArrayList FillCollection(IDataReader dr, Type objType)
        {
            ArrayList list = new ArrayList();
            try { while (dr.Read()) list.Add(CreateObject(dr, objType)); }
            finally { dr.Close(); }
            return list;
        }

        public static System.Collections.Generic.List<T> FillCollection<T>(IDataReader dr)
        {
            System.Collections.Generic.List<T> list = new System.Collections.Generic.List<T>();
            foreach (object o in FillCollection(dr, typeof(T))) list.Add((T)o);
            return list;
        }

        public static T FillObject<T>(IDataReader dr)
        {
            return (T)FillObject(dr, typeof(T));
        }

        /// <summary>The type's public properties.</summary>
        public static ArrayList GetPropertyInfo(Type objType)
        {
            return new ArrayList(objType.GetProperties());
        }

        /// <summary>Sets each writable property to its null value.</summary>
        public static object InitializeObject(object objObject, Type objType)
        {
            foreach (PropertyInfo p in objType.GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (p.CanWrite && p.GetIndexParameters().Length == 0) p.SetValue(objObject, Null.SetNull(p.PropertyType), null);
            return objObject;
        }

        private static object CreateObject(IDataReader dr, Type objType)
        {
            object obj = Activator.CreateInstance(objType);
            DotNetNuke.Entities.Modules.IHydratable hydratable = obj as DotNetNuke.Entities.Modules.IHydratable;
            if (hydratable != null)
            {
                hydratable.Fill(dr);
                return obj;
            }
            foreach (PropertyInfo p in objType.GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!p.CanWrite || p.GetIndexParameters().Length > 0) continue;
                int i;
                try { i = dr.GetOrdinal(p.Name); } catch (IndexOutOfRangeException) { continue; } catch (ArgumentException) { continue; }
                object value = dr.GetValue(i);
                p.SetValue(obj, ConvertValue(value, p.PropertyType), null);
            }
            return obj;
        }

        public static object ConvertValue(object value, Type type)
        {
            Type target = Nullable.GetUnderlyingType(type) ?? type;
            if (value == null || value == DBNull.Value) return Nullable.GetUnderlyingType(type) != null ? null : Null.SetNull(type);
            if (target.IsInstanceOfType(value)) return value;
            if (target.IsEnum) return Enum.ToObject(target, Convert.ToInt32(value));
            if (target == typeof(Guid)) return new Guid(value.ToString());
            if (target == typeof(bool) && value is string) return ((string)value) == "1" || bool.Parse((string)value);
            return Convert.ChangeType(value, target);
        }
    }

    public class XmlUtils
    {
        public static string XMLEncode(string value)
        {
            return System.Security.SecurityElement.Escape(value ?? "");
        }
    }

    public class HtmlUtils
    {
        /// <summary>Removes tags and entities; with removePunctuation also punctuation.</summary>
        public static string Clean(string html, bool removePunctuation)
        {
            if (string.IsNullOrEmpty(html)) return "";
            string text = Regex.Replace(html, "<[^>]*>", " ");
            text = HttpUtility.HtmlDecode(text);
            if (removePunctuation) text = Regex.Replace(text, @"[^\w\s]", " ");
            return Regex.Replace(text, @"\s+", " ").Trim();
        }

        public static string Shorten(string txt, int length, string suffix)
        {
            if (txt == null || txt.Length <= length) return txt;
            return txt.Substring(0, length) + suffix;
        }

        public static string StripTags(string html, bool retainSpace)
        {
            return Regex.Replace(html ?? "", "<[^>]*>", retainSpace ? " " : "");
        }
    }

    /// <summary>Tracked links; the stand-in keeps no click log, so an update records nothing.</summary>
    public class UrlController
    {
        public void UpdateUrl(int portalId, string url, string urlType, bool logActivity, bool trackClicks, int moduleId, bool newWindow) { }
    }

    public class Calendar
    {
        /// <summary>A javascript: link that asks for a date and writes it into the field.</summary>
        public static string InvokePopupCal(TextBox field)
        {
            // DNN's version opens a popup calendar. This stub only shows a browser prompt
            // prefilled with today's date in the server's short date format and copies whatever is
            // typed into the field unchecked.
            return "javascript:(function(){var f=document.getElementById('" + field.ClientID + "');var d=prompt('Date','" + DateTime.Today.ToShortDateString() + "');if(d!=null)f.value=d;})();";
        }
    }

    public class DataCache
    {
        public static object GetCache(string cacheKey) { return HttpRuntime.Cache[cacheKey]; }

        public static void SetCache(string cacheKey, object objObject)
        {
            if (objObject == null) HttpRuntime.Cache.Remove(cacheKey); else HttpRuntime.Cache.Insert(cacheKey, objObject);
        }

        public static void RemoveCache(string cacheKey) { HttpRuntime.Cache.Remove(cacheKey); }

        // The stand-in reads modules, their permissions and the page permissions from the database on
        // every request and caches none of them, so there is nothing to clear.
        public static void ClearModuleCache(int tabId) { }
        public static void ClearModulePermissionsCache(int tabId) { }
        public static void ClearTabPermissionsCache(int portalId) { }
    }

    /// <summary>Folders and files of a portal on disk, with their records in the host's tables.</summary>
    public class FileSystemUtils
    {
        public static string GetContentType(string extension)
        {
            return MimeMapping.GetMimeMapping("f." + (extension ?? "").TrimStart('.'));
        }

        /// <summary>The portal's folders (the stand-in gives every user every folder).</summary>
        public static ArrayList GetFoldersByUser(int portalId, bool includeSecure, bool includeDatabase, string permissions)
        {
            // This stub ignores includeSecure, includeDatabase and permissions and returns every
            // folder of the portal, whereas DNN filters the folders by storage type and by the
            // current user's folder permissions.
            return new DotNetNuke.Services.FileSystem.FolderController().GetFoldersByPortal(portalId);
        }

        private static string Physical(string path) { return path.Replace('\\', '/'); }

        /// <summary>Creates a folder under a parent folder (physical paths) and records it for the portal.</summary>
        public static void AddFolder(DotNetNuke.Entities.Portals.PortalSettings portalSettings, string parentFolder, string newFolder)
        {
            string path = System.IO.Path.Combine(Physical(parentFolder), newFolder);
            System.IO.Directory.CreateDirectory(path);
            new DotNetNuke.Services.FileSystem.FolderController().AddFolder(portalSettings.PortalId, FolderPath(portalSettings.HomeDirectoryMapPath, path));
        }

        /// <summary>The portal-relative path of a folder ("" for the home folder, else ending in "/").</summary>
        public static string FolderPath(string homeDirectoryMapPath, string physicalPath)
        {
            string home = Physical(homeDirectoryMapPath).TrimEnd('/') + "/";
            string path = Physical(physicalPath).TrimEnd('/') + "/";
            return path.StartsWith(home, StringComparison.OrdinalIgnoreCase) ? path.Substring(home.Length) : path;
        }

        /// <summary>
        /// Saves a posted file into a folder (a physical path); with unzip, a .zip file's entries are also
        /// written into the folder (the zip file stays). "" when it is saved, else why not.
        /// </summary>
        public static string UploadFile(string rootPath, HttpPostedFile objHtmlInputFile, bool unzip)
        {
            // Unlike DNN, this stub checks neither the host's list of allowed file extensions nor
            // the portal's disk space before saving, so every posted file is written.
            try
            {
                string folder = Physical(rootPath);
                System.IO.Directory.CreateDirectory(folder);
                string fileName = System.IO.Path.GetFileName(objHtmlInputFile.FileName.Replace('\\', '/'));
                string path = System.IO.Path.Combine(folder, fileName);
                objHtmlInputFile.SaveAs(path);
                if (unzip && path.EndsWith(".zip", StringComparison.OrdinalIgnoreCase))
                    using (System.IO.Compression.ZipArchive zip = System.IO.Compression.ZipFile.OpenRead(path))
                        foreach (System.IO.Compression.ZipArchiveEntry entry in zip.Entries)
                        {
                            string target = System.IO.Path.GetFullPath(System.IO.Path.Combine(folder, entry.FullName));
                            if (entry.Name == "" || !target.StartsWith(System.IO.Path.GetFullPath(folder), StringComparison.Ordinal)) continue;
                            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(target));
                            System.IO.Compression.ZipFileExtensions.ExtractToFile(entry, target, true);
                        }
                DotNetNuke.Entities.Portals.PortalSettings ps = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings();
                new DotNetNuke.Services.FileSystem.FileController().AddFile(ps.PortalId, fileName, FolderPath(ps.HomeDirectoryMapPath, folder), objHtmlInputFile.ContentLength, objHtmlInputFile.ContentType);
                return "";
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }

        public static string ReadFile(string filePath)
        {
            return System.IO.File.ReadAllText(Physical(filePath));
        }
    }
}
