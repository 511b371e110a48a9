// Stand-in for the photo gallery vendor's licence library (RenteRen.License2). The vendor's activation
// server cannot be reached from here and no licence file is made: every product reads as not activated,
// with no edition, and every activation is refused.
using System;
using System.Security.Cryptography;
using System.Text;

namespace RenteRen.License2
{
    /// <summary>What the installed licence says about one product.</summary>
    public class ActivationStatus
    {
        private readonly int activatedMajorVersion;

        public ActivationStatus(int activatedMajorVersion, string edition, string licenseOwner, DateTime validSince)
        {
            this.activatedMajorVersion = activatedMajorVersion;
            Edition = edition;
            License_owner = licenseOwner;
            Valid_since = validSince;
        }

        /// <summary>Whether the product is activated at all, or (given a major version) for that version or a later one.</summary>
        public bool Activated(int majorVersion = 0)
        {
            return activatedMajorVersion > 0 && activatedMajorVersion >= majorVersion;
        }

        public string Edition { get; private set; }
        public string License_owner { get; private set; }
        public DateTime Valid_since { get; private set; }
    }

    public static class License
    {
        /// <summary>The photo gallery's product code.</summary>
        public const string UMG = "UMG";

        /// <summary>No licence is installed: not activated, no edition, no owner.</summary>
        public static ActivationStatus GetActivationStatus(string sku)
        {
            return new ActivationStatus(0, "", "", DateTime.MinValue);
        }

        /// <summary>Asks the activation server to accept a serial key; it cannot be reached, so the key is refused.</summary>
        public static bool Activate(string sku, string edition, string serialKey, ref string detail)
        {
            detail = "The activation server did not accept the serial key.";
            return false;
        }

        /// <summary>The code a customer sends for a manual activation: the product and this installation's folder, hashed.</summary>
        public static string GetActivationCode(string sku)
        {
            using (SHA1 sha = SHA1.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(sku + "|" + AppDomain.CurrentDomain.BaseDirectory.ToLowerInvariant()));
                return sku + "-" + BitConverter.ToString(hash, 0, 10).Replace("-", "");
            }
        }
    }
}
