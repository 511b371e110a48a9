using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using DnnSite.Tests;
using Xunit;

// The tests share the library's settings and its root folder, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DalveTo.MiveVio.Tests
{
    /// <summary>The document library's page, folders and pop-ups as the tests use them.</summary>
    public static class Library
    {
        public const string AllRights = "|1|1|1|1|1|0|1|1|1|1";  // all but moderate: a moderated folder queues its uploads
        public const string ModerateRights = "|1|1|0|0|0|1|0|1|0|0";
        public static readonly int TabId, ModuleId;

        static Library()
        {
            int[] page = SiteClient.PageOf("Open-DocumentLibrary");
            TabId = page[0];
            ModuleId = page[1];
        }

        public static string PageUrl { get { return "/Default.aspx?tabid=" + TabId; } }
        public static string ControlUrl(string key) { return PageUrl + "&ctl=" + key + "&mid=" + ModuleId; }
        public static string Prefix(string control) { return "ctr" + ModuleId + "$" + control + "$"; }
        public static string Unique(string name) { return name + Guid.NewGuid().ToString("N").Substring(0, 8); }
        public static byte[] Bytes(string text) { return Encoding.UTF8.GetBytes(text); }
        public static int Int(string sql, params object[] values) { return Convert.ToInt32(SiteClient.Sql(sql, values)); }
        public static int UserId(string name) { return Int("SELECT UserID FROM Users WHERE Username = @p0", name); }

        /// <summary>The library's root folder (the page makes it on first use).</summary>
        public static int Root()
        {
            new SiteClient().Login("admin", "admin").Get(PageUrl);
            return Int("SELECT FolderId FROM MiveVioFolder WHERE PortalId = 0 AND FolderParentId <= 0 ORDER BY FolderId LIMIT 1");
        }

        public static string FolderPath(int folderId) { return (string)SiteClient.Sql("SELECT FolderPath FROM MiveVioFolder WHERE FolderId = @p0", folderId); }

        /// <summary>The portal's folder, which holds the versions and the moderation queue.</summary>
        public static string PortalFolder { get { return Path.GetDirectoryName(FolderPath(Root()).TrimEnd('/')); } }

        /// <summary>A folder made as the library's folder screens do: on disk and in the library, with
        /// role rights "Role|View|Add|Edit|Delete|Track|Moderate|ChangeSecurity|AddDoc|EditDoc|TrackDoc;..." or inheriting.</summary>
        public static int NewFolder(string name, string roleRights = null, int parentId = 0)
        {
            if (parentId <= 0) parentId = Root();
            string path = FolderPath(parentId) + "/" + name;
            Directory.CreateDirectory(path);
            int id = Int("CALL MiveVio_InsertFolder(@p0, @p1, @p2, @p3, 0, '', 0)", parentId, name, path, roleRights == null);
            if (roleRights != null) SiteClient.Sql("CALL MiveVio_UpdateFolderDNNRoleAssoc(@p0, @p1)", id, roleRights);
            return id;
        }

        public static void Setting(string name, string value)
        {
            SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, @p1, @p2)", ModuleId, name, value);
        }

        public static int DocumentId(int folderId, string name)
        {
            return Int("SELECT IFNULL(MAX(DocumentId), 0) FROM MiveVioDocument WHERE FolderId = @p0 AND DocumentName = @p1", folderId, name);
        }

        /// <summary>Opens the upload pane of the page for a folder (its Anthem callback) and gives the uploader frame's address.</summary>
        public static string UploaderUrl(SiteClient c, int folderId)
        {
            string page = c.Get(PageUrl);
            string id = Regex.Match(page, "g_sXSUploadDocumentClientId = '([^']*)'").Groups[1].Value;
            string json = Regex.Unescape(c.Submit(null, new Dictionary<string, string> {
                { "Anthem_CallBack", "true" }, { "Anthem_CallBackID", id }, { "Anthem_CallBackMethod", "BindData" },
                { "Anthem_CallBackArgument0", "-1" }, { "Anthem_CallBackArgument1", folderId.ToString() } }));
            return HttpUtility.HtmlDecode(Regex.Match(json, "src=\"([^\"]*XSFileUploaderPage[^\"]*)\"").Groups[1].Value);
        }

        public static string Upload(SiteClient c, int folderId, string name, byte[] content, bool unzip = false, bool overwrite = false)
        {
            c.Get(UploaderUrl(c, folderId));
            Dictionary<string, string> changes = new Dictionary<string, string> { { "__EVENTTARGET", "xsFileUploader$cmdUpload" } };
            if (unzip) changes["xsFileUploader$chxDocumentUnzip"] = "on";
            if (overwrite) changes["xsFileUploader$chxDocumentOverwrite"] = "on";
            return c.PostMultipart(null, changes, "xsFileUploader$filFileUpload", name, content);
        }

        /// <summary>The download link of a document in the page's list of the folder.</summary>
        public static string DownloadUrl(SiteClient c, int folderId, string name)
        {
            string cbo = Prefix("MiveVioView") + "cboFolder";
            c.Get(PageUrl);
            c.Submit(cbo, new Dictionary<string, string> { { cbo, folderId.ToString() } }, false);
            Match link = Regex.Match(c.Html, "<a href='([^']*)' target=\"_blank\">" + Regex.Escape(name) + "</a>");
            Assert.True(link.Success, name + " is not listed");
            return HttpUtility.HtmlDecode(link.Groups[1].Value);
        }

        /// <summary>Asserts that each image the page at the address names (src="..." or src='...') is served.</summary>
        public static void ImagesLoad(string pageUrl, string html)
        {
            foreach (Match m in Regex.Matches(html, "src=[\"']([^\"']*\\.(?:png|gif))[\"']"))
            {
                SiteClient c = new SiteClient();
                c.Get(new Uri(new Uri(SiteClient.BaseUrl + pageUrl), HttpUtility.HtmlDecode(m.Groups[1].Value)).PathAndQuery);
                Assert.True(c.Status == 200, m.Groups[1].Value + " answers " + c.Status);
            }
        }

        /// <summary>Clicks an image button (posts its click position).</summary>
        public static string Click(SiteClient c, string name)
        {
            return c.Submit(null, new Dictionary<string, string> { { name + ".x", "1" }, { name + ".y", "1" } });
        }

        /// <summary>The name of the button in the grid row that shows the text.</summary>
        public static string RowButton(string html, string text, string button)
        {
            foreach (Match row in Regex.Matches(html, "<tr[^>]*>((?:(?!</tr>).)*)</tr>", RegexOptions.Singleline))
                if (row.Value.Contains(">" + text + "<"))
                {
                    Match m = Regex.Match(row.Value, "name=\"([^\"]*\\$" + button + ")\"");
                    if (m.Success) return m.Groups[1].Value;
                }
            throw new Xunit.Sdk.XunitException("No row shows " + text);
        }

        /// <summary>The postback target of a grid header link.</summary>
        public static string Header(string html, string text)
        {
            return HttpUtility.HtmlDecode(Regex.Match(html, "__doPostBack\\(&#39;([^&]*)&#39;,&#39;&#39;\\)\">" + text + "</a>").Groups[1].Value);
        }

        /// <summary>The texts of one column of the grid's rows.</summary>
        public static List<string> Column(string html, int index)
        {
            List<string> values = new List<string>();
            foreach (Match row in Regex.Matches(html, "<tr>\\s*((?:<td>[^<]*</td>)+)", RegexOptions.Singleline))
            {
                MatchCollection cells = Regex.Matches(row.Groups[1].Value, "<td>([^<]*)</td>");
                if (cells.Count > index) values.Add(HttpUtility.HtmlDecode(cells[index].Groups[1].Value));
            }
            return values;
        }

        /// <summary>Runs the library's scheduled synchronization from the host page; gives the history shown.</summary>
        public static string RunSync()
        {
            SiteClient host = new SiteClient().Login("host", "host");
            string page = host.Get("/Host.aspx");
            Match run = Regex.Match(page, "XSScheduledSync[^<]*<a[^>]*__doPostBack\\(&#39;([^&]*)&#39;");
            return host.Submit(HttpUtility.HtmlDecode(run.Groups[1].Value), null, false);
        }

        public static void Reindex()
        {
            SiteClient host = new SiteClient().Login("host", "host");
            host.Get("/Host.aspx");
            host.Submit("cmdIndex");
        }
    }
}
