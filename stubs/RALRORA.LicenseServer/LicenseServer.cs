// Stand-in for the article module vendor's licence and activation server, which cannot be reached
// from here. It knows no invoice and no activation code: every activation is refused, and no
// licence is made. The answers are the result codes the module's activation form shows.
namespace RALRORA.Licensing
{
    public static class LicenseServer
    {
        /// <summary>The answer to an invoice it does not know.</summary>
        public const int InvoiceNotFound = 8;

        /// <summary>The answer to an activation code it cannot read.</summary>
        public const int CodeNotValid = 4;

        /// <summary>Asks the server to activate a module for the purchase of this invoice number.</summary>
        public static int Activate(string moduleName, string invoiceNumber, string domain)
        {
            return InvoiceNotFound;
        }

        /// <summary>Asks the server for the licence of an activation code (manual activation).</summary>
        public static int MakeLicense(string moduleName, string activationCode, out string licenseCode)
        {
            licenseCode = "";
            return CodeNotValid;
        }
    }
}
