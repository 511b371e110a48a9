using System;
using System.IO;
using Tormelio.DNN.Modules.Licensing;
using Xunit;

namespace Tormelio.DNN.Modules.LiveTabs.Tests
{
    public class LicenseManagerTests
    {
        private static LicenseManager Manager(string file)
        {
            return new LicenseManager(LicenseManager.LicenseType.Instance, "host-guid", "portal-guid", "example.org", "APP", file, 14, 7);
        }

        private static string TempFile(string trialStart, string key)
        {
            string file = Path.GetTempFileName();
            if (trialStart == null) File.Delete(file);
            else File.WriteAllText(file, "<license><trialStart>" + trialStart + "</trialStart><activationKey>" + key + "</activationKey></license>");
            return file;
        }

        [Fact]
        public void TrialStartsWithTheFileAndExpiresAfterItsDays()
        {
            string file = TempFile(null, "");
            LicenseManager fresh = Manager(file);
            Assert.Equal(LicenseManager.LicenseStatus.Trial, fresh.GetStatus());
            Assert.Equal(14, fresh.TrialDaysRemaining);
            Assert.True(File.Exists(file));

            LicenseManager expired = Manager(TempFile(DateTime.Now.AddDays(-14).AddMinutes(-1).ToString("yyyy-MM-dd HH:mm:ss"), ""));
            Assert.Equal(LicenseManager.LicenseStatus.TrialExpired, expired.GetStatus());
            Assert.Equal(0, expired.TrialDaysRemaining);

            LicenseManager future = Manager(TempFile(DateTime.Now.AddDays(30).ToString("yyyy-MM-dd HH:mm:ss"), ""));
            Assert.Equal(LicenseManager.LicenseStatus.TrialExpired, future.GetStatus());
        }

        [Fact]
        public void KeysAreRefusedAndAStoredKeyCountsAsRevoked()
        {
            string file = TempFile(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), "");
            LicenseManager lm = Manager(file);
            Assert.False(lm.RequestActivationKey(LicenseManager.LicenseType.Instance, "buyer@example.org"));
            Assert.False(lm.Activate("0123456789ABCDEF0123456789ABCDEF"));
            Assert.Equal(LicenseManager.LicenseStatus.Trial, Manager(file).GetStatus());

            LicenseManager stored = Manager(TempFile(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), "0123456789ABCDEF0123456789ABCDEF"));
            Assert.Equal(LicenseManager.LicenseStatus.Revoked, stored.GetStatus());
        }
    }
}
