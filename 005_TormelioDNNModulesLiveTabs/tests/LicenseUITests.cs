/*
 * Exercises the licence page of a new module on the shared install. It checks the trial status,
 * checks that the key request and key entry forms refuse bad input, and forces the expired state
 * by rewriting the licence file. The file is restored afterwards so later tests still see a
 * running trial.
 */
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using DnnSite.Tests;
using Xunit;

namespace Tormelio.DNN.Modules.LiveTabs.Tests
{
    public class LicenseUITests
    {
        [Fact]
        public void ShowsTrialDaysAndRefusesKeyRequestsAndKeys()
        {
            int[] page = LiveTabsSite.NewModule("License Test");
            string p = "ctr" + page[1] + "$LicenseUI$";
            SiteClient host = new SiteClient().Login("host", "host");
            host.Get("/Default.aspx?tabid=" + page[0] + "&ctl=License&mid=" + page[1]);
            Assert.Matches("Status: Trial - \\d+ Days Remaining", host.Html);
            // each menu button shows a picture of its own
            HashSet<string> images = new HashSet<string>();
            // Each image input's src is fetched and its bytes are stored as Base64, so the set
            // compares pictures by content; two buttons sharing one picture would leave fewer than
            // three entries.
            foreach (Match m in Regex.Matches(host.Html, "<input type=\"image\"[^>]*src=\"([^\"]*)\""))
            {
                SiteClient image = new SiteClient();
                image.Get(m.Groups[1].Value);
                images.Add(System.Convert.ToBase64String(image.Body));
            }
            Assert.Equal(3, images.Count);

            host.Submit(p + "bRequestKey");
            host.Submit(p + "bRequestKeySubmit", new Dictionary<string, string> { { p + "tbEmail", "not an address" } });
            Assert.Contains("Please enter a valid email address.", host.Html);
            host.Submit(p + "bRequestKeySubmit", new Dictionary<string, string> { { p + "tbEmail", "buyer@example.org" } });
            Assert.Contains("We were unable to locate a valid license", host.Html);

            host.Submit(p + "bRequestKeyCancel");
            host.Submit(p + "bApplyKey");
            // An empty key and a made-up one are both refused. LicenseManager stores a key only
            // after the licence server accepts it, so the file's activationKey element stays
            // empty.
            host.Submit(p + "bApplyKeySubmit", new Dictionary<string, string> { { p + "tbActivationKey", "" } });
            Assert.Contains("Invalid Activation Key", host.Html);
            host.Submit(p + "bApplyKeySubmit", new Dictionary<string, string> { { p + "tbActivationKey", "01234567-89ABCDEF-01234567-89ABCDEF" } });
            Assert.Contains("Invalid Activation Key", host.Html);
            Assert.Matches("<activationKey>\\s*</activationKey>", File.ReadAllText(LiveTabsSite.LicenseFile));
        }

        [Fact]
        public void ExpiredTrialIsNamedOnTheLicensePage()
        {
            int[] page = LiveTabsSite.NewModule("License Expired Test");
            SiteClient host = new SiteClient().Login("host", "host");
            string url = "/Default.aspx?tabid=" + page[0] + "&ctl=License&mid=" + page[1];
            host.Get(url);
            string original = File.ReadAllText(LiveTabsSite.LicenseFile);
            try
            {
                // The replacement keeps the yyyy-MM-dd HH:mm:ss form that the licence reader
                // parses exactly; a start far in the past leaves no trial days.
                File.WriteAllText(LiveTabsSite.LicenseFile, Regex.Replace(original, "<trialStart>[^<]*</trialStart>", "<trialStart>2000-01-01 00:00:00</trialStart>"));
                Assert.Contains("Status: Trial Expired", host.Get(url));
            }
            finally
            {
                File.WriteAllText(LiveTabsSite.LicenseFile, original);
            }
        }
    }
}
