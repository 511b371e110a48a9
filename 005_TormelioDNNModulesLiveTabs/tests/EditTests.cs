/*
 * Drives the LiveTabs edit control by posting its form fields as the host account, then checks the
 * result in pages fetched by other accounts or in the tabs stored for the module. The first test
 * chains every edit action on one module, so each step depends on the tab list the earlier steps
 * left behind. The second test stores tabs in two locales and checks that removing a module acts
 * on the tab shown in the locale preview.
 */
using System.Collections.Generic;
using DnnSite.Tests;
using Xunit;

namespace Tormelio.DNN.Modules.LiveTabs.Tests
{
    public class EditTests
    {
        [Fact]
        public void AddCopyRenameRolesReorderDeleteAndEmbed_EachShowsInView()
        {
            int[] source = LiveTabsSite.NewModule("Edit Source");
            LiveTabs inner = new LiveTabs();
            inner.Tabs.Add(LiveTabsSite.HtmlTab(0, "Inner", "<p>embedded by edit</p>"));
            LiveTabsSite.Store(source[1], inner);
            int[] page = LiveTabsSite.NewModule("Edit Test");
            // Control names inside the edit control take this prefix; with module 57, for example,
            // the new tab name box is posted as "ctr57$Edit$tbNewTabName".
            string p = "ctr" + page[1] + "$Edit$";
            SiteClient host = new SiteClient().Login("host", "host");
            host.Get("/Default.aspx?tabid=" + page[0] + "&ctl=Edit&mid=" + page[1]);

            host.Submit(p + "bCreateTab", new Dictionary<string, string> { { p + "tbNewTabName", "Alpha" } }, false);
            host.Submit(p + "bCreateTab", new Dictionary<string, string> { { p + "tbNewTabName", "Beta" } }, false);
            // List value 0 is Alpha, the first tab made, so the update below renames Alpha and not
            // Beta.
            host.Submit(p + "lbTabs", new Dictionary<string, string> { { p + "lbTabs", "0" } }, false);
            host.Submit(p + "cbShowTextHtml", new Dictionary<string, string> { { p + "cbShowTextHtml", "on" } }, false);
            // The first role box is posted as null and the fourth as set. The anonymous view at
            // the end shows only Beta, which bears out that the renamed tab and its copy are
            // hidden from visitors without a role.
            host.Submit(p + "bUpdate", new Dictionary<string, string>
            {
                { p + "tbTabName", "Alpha Renamed" }, { p + "tbContent", "<p>alpha body</p>" },
                { p + "cblPermissions$0", null }, { p + "cblPermissions$3", "1" }
            }, false);
            Assert.Contains("Tab updated...", host.Html);
            host.Submit(p + "ibCopyTab");
            // At this point the order is Alpha Renamed, Beta, then the copy. Selecting Beta and
            // moving it up gives the Beta, Alpha Renamed, copy order asserted below.
            host.Submit(p + "lbTabs", new Dictionary<string, string> { { p + "lbTabs", "1" } }, false);
            host.Submit(p + "ibTabUp");
            host.Submit(p + "ddlPages", new Dictionary<string, string> { { p + "ddlPages", source[0].ToString() } }, false);
            host.Submit(p + "bAddModule", null, false);
            SiteClient member = new SiteClient().Login("user", "user");
            string view = member.Get("/Default.aspx?tabid=" + page[0]);
            Assert.Equal(new[] { "Beta", "Alpha Renamed", "Alpha Renamed - Copy" }, LiveTabsSite.TabNames(view, page[1]));
            Assert.Contains("alpha body", view);
            Assert.Contains("embedded by edit", view);
            Assert.Equal(new[] { "Beta" }, LiveTabsSite.TabNames(new SiteClient().Get("/Default.aspx?tabid=" + page[0]), page[1]));

            // Value 2 is the copy, so deleting it leaves the two tabs asserted afterwards.
            host.Submit(p + "lbTabs", new Dictionary<string, string> { { p + "lbTabs", "2" } }, false);
            host.Submit(p + "ibDeleteTab");
            view = member.Get("/Default.aspx?tabid=" + page[0]);
            Assert.Equal(new[] { "Beta", "Alpha Renamed" }, LiveTabsSite.TabNames(view, page[1]));
        }

        [Fact]
        public void ModuleListActsOnTheSelectedTabWhenOtherLocalesHaveTabs()
        {
            int[] page = LiveTabsSite.NewModule("Edit Locale Test");
            LiveTabs livetabs = new LiveTabs();
            // The German tab comes first in storage, so a removal that used the first tab instead
            // of the previewed one would change the German module and fail the stored check.
            Tab german = new Tab(0, "German", "de-DE");
            german.iModules.Add(new iModule(1, 1, "German Module"));
            Tab english = new Tab(1, "English", "en-US");
            english.iModules.Add(new iModule(2, 1, "English Module"));
            livetabs.Tabs.Add(german);
            livetabs.Tabs.Add(english);
            LiveTabsSite.Store(page[1], livetabs);
            string p = "ctr" + page[1] + "$Edit$";
            SiteClient host = new SiteClient().Login("host", "host");
            host.Get("/Default.aspx?tabid=" + page[0] + "&ctl=Edit&mid=" + page[1]);

            host.Submit(p + "ddlLocalePreview", new Dictionary<string, string> { { p + "ddlLocalePreview", "en-US" } }, false);
            // No module is selected yet, so the tag name update must not report success; the 200
            // status shows it is turned down without an error page.
            host.Submit(p + "bUpdateTagName", new Dictionary<string, string> { { p + "tbTagName", "English Tag" } }, false);
            Assert.Equal(200, host.Status);
            Assert.DoesNotContain("Tag Name updated...", host.Html);
            // Value 2 is the English module's id.
            host.Submit(p + "lbModules", new Dictionary<string, string> { { p + "lbModules", "2" } }, false);
            host.Submit(p + "ibRemoveModule");

            LiveTabs stored = LiveTabsSite.Load(page[1]);
            Assert.Single(stored.GetTab(0).iModules);
            Assert.Empty(stored.GetTab(1).iModules);
        }
    }
}
