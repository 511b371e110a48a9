using System;
using System.Globalization;
using System.IO;
using System.Xml;
using Tormelio.Licensing;

namespace Tormelio.DNN.Modules.Licensing
{
    /// <summary>
    /// Licence status of a module install, kept in its licence file. The trial starts when the file is
    /// first made and runs for the given number of days. A stored activation key counts only while the
    /// licence server confirms it; it is asked again after the validate days.
    /// </summary>
    public class LicenseManager
    {
        public enum LicenseStatus { Licensed, Trial, TrialExpired, Expired, Revoked, Error }

        public enum LicenseType { Instance, Domain, Portal, Host }

        public class LicenseDetails
        {
            public string AppID;
            public string SerialKey = "";
            public string Domain;
            public LicenseType Edition;
            public DateTime TrialStart;
        }

        private const string DateFormat = "yyyy-MM-dd HH:mm:ss";
        private static readonly System.Collections.Hashtable Confirmed = new System.Collections.Hashtable();

        private readonly string hostGuid;
        private readonly string portalGuid;
        private readonly string licenseFilePath;
        private readonly int trialDays;
        private readonly int validateDays;
        private readonly LicenseDetails info;

        public LicenseManager(LicenseType edition, string hostGuid, string portalGuid, string httpAlias, string appId, string licenseFilePath, int trialDays, int validateDays)
        {
            this.hostGuid = hostGuid;
            this.portalGuid = portalGuid;
            this.licenseFilePath = licenseFilePath;
            this.trialDays = trialDays;
            this.validateDays = validateDays;
            info = new LicenseDetails { AppID = appId, Domain = httpAlias, Edition = edition };
            Load();
        }

        public LicenseDetails LicenseInfo
        {
            get { return info; }
        }

        /// <summary>Days left in the trial, 0 once it has run out.</summary>
        public int TrialDaysRemaining
        {
            get { return Math.Max(0, trialDays - (int)Math.Floor((DateTime.Now - info.TrialStart).TotalDays)); }
        }

        public LicenseStatus GetStatus()
        {
            try
            {
                if (info.SerialKey != "")
                    return IsConfirmed() ? LicenseStatus.Licensed : LicenseStatus.Revoked;
                if (info.TrialStart > DateTime.Now || TrialDaysRemaining <= 0)
                    return LicenseStatus.TrialExpired;
                return LicenseStatus.Trial;
            }
            catch (Exception)
            {
                return LicenseStatus.Error;
            }
        }

        /// <summary>Asks the licence server to e-mail a key for the purchase made with this address.</summary>
        public bool RequestActivationKey(LicenseType edition, string email)
        {
            return LicenseServer.RequestActivationKey(info.AppID, edition.ToString(), email, hostGuid, portalGuid, info.Domain);
        }

        /// <summary>Stores the key once the licence server has accepted it for this install.</summary>
        public bool Activate(string activationKey)
        {
            if (!LicenseServer.Activate(info.AppID, info.Edition.ToString(), activationKey, hostGuid, portalGuid, info.Domain))
                return false;
            info.SerialKey = activationKey;
            Confirmed[Key()] = DateTime.Now;
            Save();
            return true;
        }

        private string Key()
        {
            return licenseFilePath + "|" + info.SerialKey;
        }

        private bool IsConfirmed()
        {
            object last = Confirmed[Key()];
            if (last != null && (DateTime.Now - (DateTime)last).TotalDays < validateDays)
                return true;
            if (!LicenseServer.Validate(info.AppID, info.SerialKey, hostGuid, portalGuid, info.Domain))
                return false;
            Confirmed[Key()] = DateTime.Now;
            return true;
        }

        /// <summary>Reads the licence file, making it (and so starting the trial) on first use.</summary>
        private void Load()
        {
            if (!File.Exists(licenseFilePath))
            {
                info.TrialStart = DateTime.Now;
                Save();
                return;
            }
            XmlDocument doc = new XmlDocument();
            doc.Load(licenseFilePath);
            XmlElement root = doc.DocumentElement;
            info.TrialStart = DateTime.ParseExact(root.SelectSingleNode("trialStart").InnerText, DateFormat, CultureInfo.InvariantCulture);
            XmlNode key = root.SelectSingleNode("activationKey");
            info.SerialKey = key == null ? "" : key.InnerText.Trim();
        }

        private void Save()
        {
            XmlDocument doc = new XmlDocument();
            XmlElement root = doc.CreateElement("license");
            root.SetAttribute("appId", info.AppID);
            root.SetAttribute("edition", info.Edition.ToString());
            doc.AppendChild(root);
            root.AppendChild(doc.CreateElement("trialStart")).InnerText = info.TrialStart.ToString(DateFormat, CultureInfo.InvariantCulture);
            root.AppendChild(doc.CreateElement("activationKey")).InnerText = info.SerialKey;
            doc.Save(licenseFilePath);
        }
    }
}
