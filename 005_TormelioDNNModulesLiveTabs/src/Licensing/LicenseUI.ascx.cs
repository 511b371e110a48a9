/*
 * Runs the module's licensing screen. On every request it builds a LicenseManager for this
 * install, portal and alias, reads the license status, wires the image buttons, and sets their
 * images and confirmation prompts. A MultiView drives the flow: view 0 is the menu, view 1
 * requests a key by email, and view 2 applies a key. The menu buttons switch views and both cancel
 * buttons return to view 0. The handlers use the manager that Initialize stores in a field, so
 * Initialize must run before any of them.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Tormelio.DNN.Modules.LiveTabs.Licensing
{
    public partial class LicenseUI : DotNetNuke.Entities.Modules.PortalModuleBase
    {
        /// <summary>
        /// Folder name used to build every button image path in Initialize.
        /// </summary>
        private string DesktopModuleFolderName = "LiveTabs";
        /// <summary>
        /// App-relative path; Initialize resolves it against the page and maps it to a physical
        /// file path for the LicenseManager.
        /// </summary>
        public static string LicenseFilePath = "desktopmodules/LiveTabs/License.lic";
        public static string AppID = "YOUR_APP_ID";
        public static string ModuleName = "Live Tabs";
        public static string ModuleRuntimeVersion = "3.0.0";
        public static string PurchaseURL = "http://store.example/store.aspx";
        public static string ActivationHelpURL = "http://store.example/contact+us.aspx";
        public static int TrialDays = 14;
        public static int ValidateDays = 7;
        /// <summary>
        /// Edition selects the request-key confirmation text, the edition passed to
        /// RequestActivationKey, and the edition label; with Instance, the install-specific message
        /// is used.
        /// </summary>
        public static Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseType Edition = Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseType.Instance;
        private Tormelio.DNN.Modules.Licensing.LicenseManager lm;
        private Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseStatus Status;

        protected void Page_Load(System.Object sender, System.EventArgs e)
        {
            // Runs on every request, postbacks included, because ASP.NET keeps no handler wiring
            // between requests; click events are raised after Page_Load, so the handlers attached
            // in Initialize are in place in time.
            Initialize();

            // Only the TrialExpired and Trial states write a status line; any other state leaves
            // lStatus as the markup has it.
            if (Status == Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseStatus.TrialExpired)
                lStatus.Text = "<span class=\"SubHead\">Status: Trial Expired - Please activate license to resume functionality.</span>";
            else if (Status == Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseStatus.Trial)
                lStatus.Text = "<span class=\"SubHead\">Status: Trial - " + lm.TrialDaysRemaining.ToString() + " Days Remaining</span>";

            lTitle.Text = "Licensing";
        }

        private void Initialize()
        {
            String LicenseFile = Request.MapPath(Page.ResolveUrl(LicenseFilePath));
            // The manager receives the host GUID, the portal GUID, the current portal alias, the
            // application id, the mapped license file, and the trial and validation day counts.
            lm = new Tormelio.DNN.Modules.Licensing.LicenseManager(Edition, PortalSettings.HostSettings["GUID"].ToString(), PortalSettings.GUID.ToString(), PortalAlias.HTTPAlias, AppID, LicenseFile, TrialDays, ValidateDays);
            Status = lm.GetStatus();

            // event handlers
            bPurchaseKey.Click += new System.Web.UI.ImageClickEventHandler(bPurchaseKey_Click);
            bRequestKey.Click += new System.Web.UI.ImageClickEventHandler(bRequestKey_Click);
            bApplyKey.Click += new System.Web.UI.ImageClickEventHandler(bApplyKey_Click);
            bRequestKeySubmit.Click += new ImageClickEventHandler(bRequestSubmit_Click);
            bRequestKeyCancel.Click += new ImageClickEventHandler(bCancel_Click);
            bApplyKeySubmit.Click += new ImageClickEventHandler(bApplyKeySubmit_Click);
            bApplyKeyCancel.Click += new ImageClickEventHandler(bCancel_Click);
            bContinue.Click += new ImageClickEventHandler(bContinue_Click);

            // purchase button
            bPurchaseKey.Attributes.Clear();
            // The confirm result is returned from onclick, so declining in the browser stops the
            // postback and the redirect in bPurchaseKey_Click never runs.
            bPurchaseKey.Attributes.Add("onClick", "return confirm('Redirect to store.example to purchase license?');");

            // request key button
            bRequestKeySubmit.Attributes.Clear();
            // Domain and the default case quote the license domain, Portal quotes the portal name
            // and id, and Instance and Host share the same install-wide text.
            switch (Edition)
            {

                case Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseType.Domain:
                    bRequestKeySubmit.Attributes.Add("onClick", "return confirm('Your license is domain specific and non-transferable. Please ensure that the domain for which you are requesting an activation key is correct.\\n\\nDomain: " + lm.LicenseInfo.Domain + "');");
                    break;
                case Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseType.Instance:
                    bRequestKeySubmit.Attributes.Add("onClick", "return confirm('Your license is DNN Install specific and non-transferable. Please confirm that you would like to request an activation key for this install.');");
                    break;
                case Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseType.Portal:
                    bRequestKeySubmit.Attributes.Add("onClick", "return confirm('Your license is DNN Portal specific and non-transferable. Please confirm that you would like to request an activation key for this portal.\\n\\nPortal Name: " + PortalSettings.PortalName + "\\nPortal Id: " + PortalSettings.PortalId.ToString() + "');");
                    break;
                case Tormelio.DNN.Modules.Licensing.LicenseManager.LicenseType.Host:
                    bRequestKeySubmit.Attributes.Add("onClick", "return confirm('Your license is DNN Install specific and non-transferable. Please confirm that you would like to request an activation key for this install.');");
                    break;
                default:
                    bRequestKeySubmit.Attributes.Add("onClick", "return confirm('Licenses are domain specific and non-transferable. Please ensure that the domain for which you are requesting an activation key is correct.\\n\\nDomain: " + lm.LicenseInfo.Domain + "');");
                    break;
            }

            // images
            bPurchaseKey.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/PurchaseKey.gif");
            bRequestKey.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/RequestKey.gif");
            bApplyKey.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/ApplyKey.gif");

            bRequestKeySubmit.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/Submit.gif");
            bRequestKeyCancel.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/Cancel.gif");

            bApplyKeySubmit.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/Submit.gif");
            bApplyKeyCancel.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/Cancel.gif");

            bContinue.ImageUrl = Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/LicenseUI/Images/Continue.gif");

            // Example: with ModuleName Live Tabs and Edition Instance, the label reads Product:
            // Live Tabs | Instance Edition.
            lEdition.Text = "Product: "+ModuleName+" | " + Edition.ToString() + " Edition";
        }

        /// <summary>
        /// Continue is made visible by the two submit handlers after a success. It restores the
        /// views, then advances from the request view to the apply view, or redirects from the
        /// apply view to the module's page. From view 0 it only makes the views visible again.
        /// </summary>
        private void bContinue_Click(System.Object sender, System.Web.UI.ImageClickEventArgs e)
        {
            bContinue.Visible = false;
            mView.Visible = true;
            if (mView.ActiveViewIndex == 1)
            {
                lStatus.Text = "<span class=\"Normal\">Enter the activation key and click submit.</span>";
                lTitle.Text = "Apply Activation Key";
                mView.ActiveViewIndex = 2;
            }
            else if (mView.ActiveViewIndex == 2)
            {
                // return to module page
                Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId));
            }
        }

        private void bApplyKeySubmit_Click(System.Object sender, System.Web.UI.ImageClickEventArgs e)
        {
            lTitle.Text = "Apply Activation Key";
            // Hyphens are ignored when counting, so eight groups of four characters joined by
            // hyphens pass with 32 characters. Activate still receives the trimmed key with its
            // hyphens, and a wrong length fails before the manager is called.
            if (tbActivationKey.Text.Trim().Replace("-", "").Length != 32)
            {
                lStatus.Text = "<span class=\"NormalRed\">Invalid Activation Key</span>";
            }
            else if (lm.Activate(tbActivationKey.Text.Trim()))
            {
                lStatus.Text = "<span class=\"NormalBold\">Your license has been successfully activated!</span>";
                bContinue.Visible = true;
                mView.Visible = false;
            }
            else
            {
                lStatus.Text = "<span class=\"NormalRed\">Invalid Activation Key</span>";
            }
        }

        private void bCancel_Click(System.Object sender, System.Web.UI.ImageClickEventArgs e)
        {
            // return to view menu
            mView.ActiveViewIndex = 0;
        }

        private void bRequestSubmit_Click(System.Object sender, System.Web.UI.ImageClickEventArgs e)
        {
            lTitle.Text = "Request Activation Key";
            // Checks run in order. The email format comes first. Next, a license domain containing
            // localhost in any case, e.g. LocalHost:8080, is refused without contacting the
            // manager. Only then is a key requested, and a false result is reported as no license
            // found for that address.
            if (!(IsEmail(tbEmail.Text.Trim())))
            {
                lStatus.Text = "<span class=\"NormalRed\">Please enter a valid email address.</span>";
            }
            else if (lm.LicenseInfo.Domain.ToUpper().IndexOf("LOCALHOST") > -1)
            {
                lStatus.Text = "<span class=\"NormalRed\">Localhost domain names cannot be activated. Please <a href=\"" + ActivationHelpURL + "\">Contact Us</a> if you need further assistance. Thanks</span>";
            }
            else if (lm.RequestActivationKey(Edition, tbEmail.Text.Trim()))
            {
                lStatus.Text = "<span class=\"NormalBold\">Your activation key has been emailed to you. Thanks</span>";

                bContinue.Visible = true;
                mView.Visible = false;
            }
            else
            {
                lStatus.Text = "<span class=\"NormalRed\">We were unable to locate a valid license with provided email address. Please <a href=\"" + ActivationHelpURL + "\">Contact Us</a> if you've verified your email address is the same address used to purchase the license.</span>";
            }
        }

        private void bApplyKey_Click(System.Object sender, System.Web.UI.ImageClickEventArgs e)
        {
            lStatus.Text = "<span class=\"Normal\">Enter the activation key and click submit.</span>";
            lTitle.Text = "Apply Activation Key";
            mView.ActiveViewIndex = 2;
        }

        private void bRequestKey_Click(System.Object sender, System.Web.UI.ImageClickEventArgs e)
        {
            lStatus.Text = "<span class=\"Normal\">To request an activation key you must have purchased a license for this module. If you have not yet purchased a license then click the Purchase link otherwise <strong>enter the email address used to purchase the license below.</strong></span>";
            lTitle.Text = "Request Activation Key";
            mView.ActiveViewIndex = 1;
        }

        /// <summary>
        /// Declared with EventArgs yet attached as an ImageClickEventHandler, which delegate
        /// contravariance allows; it sends the application id as the addcart query value.
        /// </summary>
        private void bPurchaseKey_Click(Object sender, System.EventArgs e)
        {
            Response.Redirect(PurchaseURL + "?addcart=" + lm.LicenseInfo.AppID);
        }

        /// <summary>
        /// A null address is treated as empty, which the pattern rejects.
        /// </summary>
        private Boolean IsEmail(string EmailAddress)
        {
            if (EmailAddress == null)
                EmailAddress = "";

            string emailRegex = @"^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$";
            System.Text.RegularExpressions.Regex emailReg = new System.Text.RegularExpressions.Regex(emailRegex);
            if (emailReg.IsMatch(EmailAddress))
                return true;
            else
                return false;
        }
    }
}
