/*
 * Renders module pages as anonymous and logged-in visitors and checks which tabs, bodies and
 * scripts appear. Tabs are stored straight into the module's data, and each test makes its own
 * pages. The tests cover role limits, tokens, embedded modules, locale choice, the expired trial,
 * deep links and remembered tabs. The expiry test rewrites the shared licence file and restores it
 * in finally.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using DnnSite.Tests;
using Xunit;

namespace Tormelio.DNN.Modules.LiveTabs.Tests
{
    public class ViewTests
    {
        /// <summary>
        /// The query, when given, must start with "&amp;" because it is appended after the tabid
        /// value.
        /// </summary>
        private static string PageUrl(int[] page, string query = "")
        {
            return "/Default.aspx?tabid=" + page[0] + query;
        }

        [Fact]
        public void ShowsHtmlTabsWithTokensAndAModuleFromAnotherPage_RoleTabOnlyForMembers()
        {
            int[] source = LiveTabsSite.NewModule("Embedded Source");
            LiveTabs inner = new LiveTabs();
            inner.Tabs.Add(LiveTabsSite.HtmlTab(0, "Inner", "<p>embedded body</p>"));
            LiveTabsSite.Store(source[1], inner);
            int[] page = LiveTabsSite.NewModule("View Test");
            LiveTabs livetabs = new LiveTabs();
            Tab welcome = LiveTabsSite.HtmlTab(0, "Welcome", "<p>Hi [User:Username] on [LiveTabs:tabname]</p>");
            // The embedded module is named by its module id first, then its page id.
            welcome.iModules.Add(new iModule(source[1], source[0], "Embedded Source"));
            livetabs.Tabs.Add(welcome);
            // Role "1" hides this tab from anonymous visitors; the logged-in user's view below
            // shows it.
            livetabs.Tabs.Add(LiveTabsSite.HtmlTab(1, "Members", "<p>members only</p>", "1"));
            LiveTabsSite.Store(page[1], livetabs);

            SiteClient anonymous = new SiteClient();
            string html = anonymous.Get(PageUrl(page));
            Assert.Equal(new[] { "Welcome" }, LiveTabsSite.TabNames(html, page[1]));
            // The username token renders empty for an anonymous visitor, which leaves two spaces,
            // while the tab name token becomes Welcome.
            Assert.Contains("Hi  on Welcome", html);
            Assert.Contains("embedded body", html);
            Assert.DoesNotContain("members only", html);

            html = new SiteClient().Login("user", "user").Get(PageUrl(page));
            Assert.Equal(new[] { "Welcome", "Members" }, LiveTabsSite.TabNames(html, page[1]));
            Assert.Contains("Hi user on Welcome", html);
            Assert.Contains("members only", html);
        }

        [Fact]
        public void WhenNoTabIsVisibleToTheVisitorShowsNeitherTabsNorTheModulesTheyEmbed()
        {
            int[] page = LiveTabsSite.NewModule("Hidden Tabs Test");
            int[] source = LiveTabsSite.NewModule("Hidden Source");
            // The source module is moved onto the same page after the tabs module, so its content
            // could also show there outside the tabs. The asserts require it to stay hidden from
            // visitors who cannot see the tab that embeds it.
            SiteClient.Sql("UPDATE TabModules SET TabID = @p0, ModuleOrder = 2 WHERE ModuleID = @p1", page[0], source[1]);
            LiveTabs inner = new LiveTabs();
            inner.Tabs.Add(LiveTabsSite.HtmlTab(0, "Inner", "<p>embedded body</p>"));
            LiveTabsSite.Store(source[1], inner);
            LiveTabs livetabs = new LiveTabs();
            Tab members = LiveTabsSite.HtmlTab(0, "Members", "<p>members only</p>", "1");
            members.iModules.Add(new iModule(source[1], page[0], "Hidden Source"));
            livetabs.Tabs.Add(members);
            LiveTabsSite.Store(page[1], livetabs);

            SiteClient anonymous = new SiteClient();
            string html = anonymous.Get(PageUrl(page));
            Assert.Equal(200, anonymous.Status);
            Assert.DoesNotContain("LiveTabsWrapper" + page[1], html);
            Assert.DoesNotContain("embedded body", html);
            html = new SiteClient().Login("user", "user").Get(PageUrl(page));
            Assert.Contains("members only", html);
            Assert.Contains("embedded body", html);
        }

        [Fact]
        public void AfterTheTrialDaysShowsTheExpiredMessageInsteadOfTabs()
        {
            int[] page = LiveTabsSite.NewModule("Expiry Test");
            LiveTabs livetabs = new LiveTabs();
            livetabs.Tabs.Add(LiveTabsSite.HtmlTab(0, "Only", "<p>trial content</p>"));
            LiveTabsSite.Store(page[1], livetabs);
            SiteClient client = new SiteClient();
            Assert.Contains("trial content", client.Get(PageUrl(page)));

            string original = File.ReadAllText(LiveTabsSite.LicenseFile);
            try
            {
                // LicenseManager counts whole days since the start, so fifteen days leave no trial
                // only while the configured trial is fifteen days or fewer.
                string started = DateTime.Now.AddDays(-15).ToString("yyyy-MM-dd HH:mm:ss");
                File.WriteAllText(LiveTabsSite.LicenseFile, Regex.Replace(original, "<trialStart>[^<]*</trialStart>", "<trialStart>" + started + "</trialStart>"));
                string html = client.Get(PageUrl(page));
                Assert.Contains("Live Tabs Trial Expired!", html);
                Assert.DoesNotContain("trial content", html);
                Assert.DoesNotContain("LiveTabsWrapper", html);
            }
            finally
            {
                File.WriteAllText(LiveTabsSite.LicenseFile, original);
            }
        }

        [Fact]
        public void LocaleTabsFollowTheLanguage_FallbackOnlyWhenNoneMatches()
        {
            int[] page = LiveTabsSite.NewModule("Locale Test");
            LiveTabs livetabs = new LiveTabs();
            livetabs.Tabs.Add(new Tab(0, "German", "de-DE") { Content = "<p>deutsch</p>" });
            // With no language in the query only the fallback tab shows; asking for de-DE shows
            // German and drops the fallback.
            livetabs.Tabs.Add(new Tab(1, "Fallback", "fall") { Content = "<p>fallback</p>" });
            LiveTabsSite.Store(page[1], livetabs);

            SiteClient client = new SiteClient();
            Assert.Equal(new[] { "Fallback" }, LiveTabsSite.TabNames(client.Get(PageUrl(page)), page[1]));
            Assert.Equal(new[] { "German" }, LiveTabsSite.TabNames(client.Get(PageUrl(page, "&language=de-DE")), page[1]));
        }

        [Fact]
        public void LiveTabIdLinkSelectsTheTabWhoseIdRepeatsTheModuleDigits()
        {
            int[] page = LiveTabsSite.NewModule("Deep Link Test");
            LiveTabs livetabs = new LiveTabs();
            livetabs.Tabs.Add(LiveTabsSite.HtmlTab(0, "First", "<p>one</p>"));
            // This tab's id equals the module id, so the link value is the module id written
            // twice; with module 57, the value 5757 selects the second tab, at index 1.
            livetabs.Tabs.Add(LiveTabsSite.HtmlTab(page[1], "Linked", "<p>two</p>"));
            livetabs.Persistence = true;
            LiveTabsSite.Store(page[1], livetabs);

            SiteClient client = new SiteClient();
            string html = client.Get(PageUrl(page, "&LiveTabId=" + page[1] + page[1]));
            Assert.Contains("jQuery('#LiveTabsWrapper" + page[1] + "').tabs({selected:1", html);
            Assert.Contains("jQuery.scrollTo('#LiveTabsWrapper" + page[1] + "'", html);

            // the embedded scrollTo scrolls the window (1.4 scrolled document.body in WebKit browsers) and uses
            // jQuery.Tween (jQuery 1.8) only where the embedded jQuery has it
            string jquery = "", scrollTo = "";
            foreach (Match m in Regex.Matches(html, "<script src=\"([^\"]*WebResource.axd[^\"]*)\""))
            {
                // Script src attributes hold HTML-encoded ampersands, which must be decoded before
                // the URL is fetched.
                string script = client.Get(System.Web.HttpUtility.HtmlDecode(m.Groups[1].Value));
                // The jQuery file is found by its banner text, and the scrollTo plugin by the text
                // "scrollTo=".
                if (Regex.IsMatch(script, @"jQuery (JavaScript Library )?v\d")) jquery = script;
                if (script.Contains("scrollTo=")) scrollTo = script;
            }
            Assert.NotEqual("", jquery);
            Assert.DoesNotContain("webkit", scrollTo);
            Assert.True(jquery.Contains("Tween") || !scrollTo.Contains("Tween"), "scrollTo needs a newer jQuery than the one embedded");

            // a remembered tab the module no longer has, or a cookie that is no number, opens the first tab
            foreach (string remembered in new[] { "1", "2", "x" })
            {
                // A new WebClient sends only this cookie, so nothing from the client above affects
                // the choice. "1" names the second tab, "2" is past the last tab and "x" is not a
                // number.
                System.Net.WebClient browser = new System.Net.WebClient();
                browser.Headers.Add(System.Net.HttpRequestHeader.Cookie, "LiveTabsWrapper" + page[1] + "=" + remembered);
                html = browser.DownloadString(SiteClient.BaseUrl + PageUrl(page));
                Assert.Equal(new[] { "First", "Linked" }, LiveTabsSite.TabNames(html, page[1]));
                Assert.Equal(remembered == "1", html.Contains("tabs({selected:1"));
            }

            // a link to a tab the module no longer has opens the first tab
            html = client.Get(PageUrl(page, "&LiveTabId=" + page[1] + "7"));
            // The tab ids here are 0 and the module id, so a link ending in 7 names a tab the
            // module does not have, and the page must still render both tabs.
            Assert.Equal(200, client.Status);
            Assert.Equal(new[] { "First", "Linked" }, LiveTabsSite.TabNames(html, page[1]));
        }
    }
}
