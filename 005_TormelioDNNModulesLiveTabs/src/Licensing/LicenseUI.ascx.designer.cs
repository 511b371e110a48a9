namespace Tormelio.DNN.Modules.LiveTabs.Licensing
{
    public partial class LicenseUI
    {
        protected global::System.Web.UI.WebControls.Label lTitle;
        protected global::System.Web.UI.WebControls.Label lStatus;
        protected global::System.Web.UI.WebControls.ImageButton bContinue;
        protected global::System.Web.UI.WebControls.MultiView mView;
        protected global::System.Web.UI.WebControls.View viewMenu;
        protected global::System.Web.UI.WebControls.ImageButton bPurchaseKey;
        protected global::System.Web.UI.WebControls.ImageButton bRequestKey;
        protected global::System.Web.UI.WebControls.ImageButton bApplyKey;
        protected global::System.Web.UI.WebControls.Label lEdition;
        protected global::System.Web.UI.WebControls.View viewRequestKey;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.TextBox tbEmail;
        protected global::System.Web.UI.WebControls.ImageButton bRequestKeySubmit;
        protected global::System.Web.UI.WebControls.ImageButton bRequestKeyCancel;
        protected global::System.Web.UI.WebControls.View viewApplyKey;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.WebControls.TextBox tbActivationKey;
        protected global::System.Web.UI.WebControls.ImageButton bApplyKeySubmit;
        protected global::System.Web.UI.WebControls.ImageButton bApplyKeyCancel;
    }
}
