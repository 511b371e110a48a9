/*
 * Checks three module forms by posting them as the host and reading back either stored data or the
 * page view: the options form's width and fade settings, the settings form's jQuery flag, and the
 * import of tabs from a CSS Tabs module. The import test builds its source module directly in the
 * database, adding the table and definition when they are absent, so it can run on a site that
 * never had CSS Tabs.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using DnnSite.Tests;
using Tormelio.DNN.Modules.LiveTabs.CSSTabs;
using Xunit;

namespace Tormelio.DNN.Modules.LiveTabs.Tests
{
    public class OptionsSettingsTests
    {
        [Fact]
        public void OptionsAreSavedAndAppearInTheView()
        {
            int[] page = LiveTabsSite.NewModule("Options Test");
            LiveTabs livetabs = new LiveTabs();
            livetabs.Tabs.Add(LiveTabsSite.HtmlTab(0, "One", "<p>one</p>"));
            LiveTabsSite.Store(page[1], livetabs);
            string p = "ctr" + page[1] + "$Options$";
            SiteClient host = new SiteClient().Login("host", "host");
            host.Get("/Default.aspx?tabid=" + page[0] + "&ctl=Options&mid=" + page[1]);
            // The checkbox is posted on its own before the update, so the width box is filled in a
            // later post than the one that turns it on.
            host.Submit(p + "cbSpecifyWidth", new Dictionary<string, string> { { p + "cbSpecifyWidth", "on" } }, false);
            host.Submit(p + "bUpdate", new Dictionary<string, string> { { p + "tbWidth", "640" }, { p + "cbFxFade", "on" } }, false);

            LiveTabs stored = LiveTabsSite.Load(page[1]);
            // Theme and skin are not posted, so both keep Default. The wrapper class below joins
            // "livetabs" with the theme and skin names in lower case, giving
            // "livetabsdefaultdefault".
            Assert.Equal("Default", stored.Theme);
            Assert.Equal("Default", stored.Skin);
            string view = host.Get("/Default.aspx?tabid=" + page[0]);
            Assert.Contains("<div style=\"width:640px\" class=\"livetabsdefaultdefault\">", view);
            // The fade option appears as an opacity toggle in the tabs call.
            Assert.Contains("tabs({fx: { opacity: 'toggle'} })", view);
            Assert.Contains("LiveTabs/Themes/Default/Default.css", view);
        }

        [Fact]
        public void SettingsSaveTheJQueryFlag()
        {
            int[] page = LiveTabsSite.NewModule("Settings Test");
            SiteClient host = new SiteClient().Login("host", "host");
            host.Get("/Default.aspx?tabid=" + page[0] + "&ctl=Module&ModuleId=" + page[1]);
            // The flag is stored in ModuleSettings as the upper-case text TRUE, not as a number.
            host.Submit("cmdUpdate", new Dictionary<string, string> { { "ModuleSettings$cbUseDNNJquery", "on" } }, false);
            Assert.Equal("TRUE", SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'UseDNNJquery'", page[1]));
        }

        [Fact]
        public void ImportFromCssTabsCreatesTheTabsWithTheirRoles()
        {
            // IF NOT EXISTS and the count check stop reruns from failing on an existing table or
            // adding a second definition.
            SiteClient.Sql("CREATE TABLE IF NOT EXISTS CSSTabs (modID INT NOT NULL, Data LONGTEXT NULL)");
            if (SiteClient.Sql("SELECT COUNT(*) FROM ModuleDefinitions WHERE FriendlyName = 'CSS Tabs'").ToString() == "0")
                SiteClient.Sql("INSERT INTO DesktopModules (ModuleName, FriendlyName) VALUES ('CSSTabs', 'CSS Tabs'); INSERT INTO ModuleDefinitions (DesktopModuleID, FriendlyName) VALUES (LAST_INSERT_ID(), 'CSS Tabs')");
            object cssPageId = SiteClient.Sql("INSERT INTO Tabs (PortalID, TabName, TabOrder) VALUES (0, 'Old Tabs', 60); SELECT LAST_INSERT_ID();");
            object cssModuleId = SiteClient.Sql("INSERT INTO Modules (ModuleDefID, PortalID) SELECT ModuleDefID, 0 FROM ModuleDefinitions WHERE FriendlyName = 'CSS Tabs'; SELECT LAST_INSERT_ID();");
            SiteClient.Sql("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@p0, @p1, 'Old Tabs', 'ContentPane', 1)", cssPageId, cssModuleId);
            CSSModule css = new CSSModule();
            // The HTML is stored entity-encoded; the final assertion looks only for plain words,
            // which match either way.
            CSSTab open = new CSSTab { TabName = "Open", ShowTextHtml = true, HTML = "&lt;p&gt;open to all&lt;/p&gt;" };
            CSSTab members = new CSSTab { TabName = "Members", ShowTextHtml = true, HTML = "&lt;p&gt;imported for members&lt;/p&gt;" };
            // Only the Members tab carries a role, so the anonymous view must show Open alone
            // while the logged-in user sees both tabs.
            members.Permissions.Add("Registered Users");
            css.AllTabs.Add(open);
            css.AllTabs.Add(members);
            StringWriter xml = new StringWriter();
            new XmlSerializer(typeof(CSSModule)).Serialize(xml, css);
            SiteClient.Sql("INSERT INTO CSSTabs (modID, Data) VALUES (@p0, @p1)", cssModuleId, xml.ToString());

            int[] page = LiveTabsSite.NewModule("Import Test");
            SiteClient host = new SiteClient().Login("host", "host");
            host.Get("/Default.aspx?tabid=" + page[0] + "&ctl=Module&ModuleId=" + page[1]);
            // The import box is set first; the import button then posts the CSS Tabs module id
            // chosen in the list.
            host.Submit("ModuleSettings$cbImportCSSTabs", new Dictionary<string, string> { { "ModuleSettings$cbImportCSSTabs", "on" } }, false);
            host.Submit("ModuleSettings$bImportModule", new Dictionary<string, string> { { "ModuleSettings$ddlCSSTabs", cssModuleId.ToString() } }, false);
            Assert.Contains("CSS Tabs module successfully imported...", host.Html);

            string url = "/Default.aspx?tabid=" + page[0];
            Assert.Equal(new[] { "Open" }, LiveTabsSite.TabNames(new SiteClient().Get(url), page[1]));
            string member = new SiteClient().Login("user", "user").Get(url);
            Assert.Equal(new[] { "Open", "Members" }, LiveTabsSite.TabNames(member, page[1]));
            Assert.Contains("imported for members", member);
        }
    }
}
