// Stand-in for the vendor's licence and activation server, which cannot be reached from here.
// It knows no purchase and no key: every request for a key, activation and validation is refused.
namespace Tormelio.Licensing
{
    public static class LicenseServer
    {
        /// <summary>Asks the server to e-mail an activation key for a purchase made with this address.</summary>
        public static bool RequestActivationKey(string appId, string edition, string email, string hostGuid, string portalGuid, string domain)
        {
            return false;
        }

        /// <summary>Asks the server to accept an activation key for this install.</summary>
        public static bool Activate(string appId, string edition, string activationKey, string hostGuid, string portalGuid, string domain)
        {
            return false;
        }

        /// <summary>Asks the server whether a stored activation key is still valid.</summary>
        public static bool Validate(string appId, string activationKey, string hostGuid, string portalGuid, string domain)
        {
            return false;
        }
    }
}
