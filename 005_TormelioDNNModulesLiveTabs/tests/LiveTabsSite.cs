/*
 * Test helpers that add pages holding their own LiveTabs module straight into the site database,
 * read and write the module's tab data as XML, and pick tab labels out of rendered HTML. The tests
 * share that database and the single licence file, so parallel runs are turned off for the
 * assembly.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using DnnSite.Tests;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Tormelio.DNN.Modules.LiveTabs.Tests
{
    /// <summary>Pages with a LiveTabs module of their own, and its stored tabs.</summary>
    public static class LiveTabsSite
    {
        /// <summary>Adds a page holding a new LiveTabs module; returns {tabId, moduleId}.</summary>
        public static int[] NewModule(string title)
        {
            // Each call makes a new page and module, so tests do not share modules; the module row
            // takes the definition named LiveTabs, and the two are linked in ContentPane.
            int tabId = Convert.ToInt32(SiteClient.Sql("INSERT INTO Tabs (PortalID, TabName, TabOrder) VALUES (0, @p0, 50); SELECT LAST_INSERT_ID();", title));
            int moduleId = Convert.ToInt32(SiteClient.Sql("INSERT INTO Modules (ModuleDefID, PortalID) SELECT ModuleDefID, 0 FROM ModuleDefinitions WHERE FriendlyName = 'LiveTabs'; SELECT LAST_INSERT_ID();"));
            SiteClient.Sql("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@p0, @p1, @p2, 'ContentPane', 1)", tabId, moduleId, title);
            return new[] { tabId, moduleId };
        }

        public static void Store(int moduleId, LiveTabs livetabs)
        {
            StringWriter xml = new StringWriter();
            new XmlSerializer(typeof(LiveTabs)).Serialize(xml, livetabs);
            // Deleting first keeps one data row per module, however often Store is called.
            SiteClient.Sql("DELETE FROM LiveTabs WHERE modID = @p0; INSERT INTO LiveTabs (modID, Data) VALUES (@p0, @p1)", moduleId, xml.ToString());
        }

        public static LiveTabs Load(int moduleId)
        {
            return (LiveTabs)new XmlSerializer(typeof(LiveTabs)).Deserialize(new StringReader((string)SiteClient.Sql("SELECT Data FROM LiveTabs WHERE modID = @p0", moduleId)));
        }

        public static Tab HtmlTab(int id, string name, string content, params string[] roles)
        {
            // The locale "all" lets the tab show whatever the language, unlike the locale tabs
            // built in other tests.
            Tab tab = new Tab(id, name, "all") { Content = content };
            tab.Permissions.AddRange(roles);
            return tab;
        }

        public static string LicenseFile
        {
            get { return Path.Combine(SiteClient.SiteDir, "DesktopModules/LiveTabs/License.lic"); }
        }

        /// <summary>The labels of the tab strip in the page, in order.</summary>
        public static string[] TabNames(string html, int moduleId)
        {
            // Tab item ids are "LiveTab" followed by the module id and more digits; with module
            // 57, an item "LiveTab570" whose link text is Welcome yields "Welcome".
            MatchCollection m = Regex.Matches(html, "<li id=\"LiveTab" + moduleId + "\\d+\"><a[^>]*>([^<]*)</a>");
            string[] names = new string[m.Count];
            for (int i = 0; i < names.Length; i++) names[i] = m[i].Groups[1].Value;
            return names;
        }
    }
}
