namespace Tormelio.DNN.Modules.LiveTabs
{
    public partial class Settings
    {
        protected global::DotNetNuke.UI.UserControls.LabelControl lUseDNNJquery;
        protected global::System.Web.UI.WebControls.CheckBox cbUseDNNJquery;
        protected global::DotNetNuke.UI.UserControls.LabelControl lImportCSSTabs;
        protected global::System.Web.UI.WebControls.CheckBox cbImportCSSTabs;
        protected global::System.Web.UI.WebControls.Panel panImportCSSTabs;
        protected global::DotNetNuke.UI.UserControls.LabelControl lCSSTabsModule;
        protected global::System.Web.UI.WebControls.DropDownList ddlCSSTabs;
        protected global::System.Web.UI.WebControls.LinkButton bImportModule;
    }
}
