// Stand-in for DNN's own HTML module (Text/HTML): one text per module, stored as its editor gives it (encoded)
// and shown decoded by its view, edited by its edit control, with a settings control (tokens in the text
// replaced or not). Its controller and info class keep DNN's names, which other modules reach by reflection.
using System;
using System.Web;
using System.Web.UI.WebControls;
using DotNetNuke.Data;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Security;

namespace DotNetNuke.Modules.HTML
{
    public class HtmlTextInfo
    {
        public HtmlTextInfo() { ModuleId = -1; CreatedByUser = -1; DeskTopHTML = ""; DesktopSummary = ""; CreatedDate = DateTime.Now; }

        public int ModuleId { get; set; }
        public string DeskTopHTML { get; set; }
        public string DesktopSummary { get; set; }
        public int CreatedByUser { get; set; }
        public DateTime CreatedDate { get; set; }
    }

    public class HtmlTextController
    {
        private const string Select = "SELECT ModuleID AS ModuleId, IFNULL(DesktopHtml, '') AS DeskTopHTML, IFNULL(DesktopSummary, '') AS DesktopSummary, IFNULL(CreatedByUser, -1) AS CreatedByUser, CreatedDate FROM {q}HtmlText ";

        /// <summary>The module's text, or null when it has none yet.</summary>
        public HtmlTextInfo GetHtmlText(int moduleId)
        {
            return DotNetNuke.Common.Utilities.CBO.FillObject<HtmlTextInfo>(Db.Reader(Select + "WHERE ModuleID = ?", moduleId));
        }

        public void AddHtmlText(HtmlTextInfo objText)
        {
            Db.Execute("INSERT INTO {q}HtmlText (ModuleID, DesktopHtml, DesktopSummary, CreatedByUser, CreatedDate, LastModifiedByUser, LastModifiedOnDate) VALUES (?, ?, ?, ?, ?, ?, NOW())",
                objText.ModuleId, objText.DeskTopHTML, objText.DesktopSummary, objText.CreatedByUser, objText.CreatedDate, objText.CreatedByUser);
        }

        /// <summary>
        /// Each module keeps a single row, and every update overwrites it. DNN's own HTML module
        /// instead keeps each saved version of the text, together with its workflow state.
        /// </summary>
        public void UpdateHtmlText(HtmlTextInfo objText)
        {
            Db.Execute("UPDATE {q}HtmlText SET DesktopHtml = ?, DesktopSummary = ?, LastModifiedByUser = ?, LastModifiedOnDate = NOW() WHERE ModuleID = ?",
                objText.DeskTopHTML, objText.DesktopSummary, DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo().UserID, objText.ModuleId);
        }

        public void DeleteHtmlText(int moduleId)
        {
            Db.Execute("DELETE FROM {q}HtmlText WHERE ModuleID = ?", moduleId);
        }
    }

    /// <summary>The view: the module's text (tokens replaced when its settings say so), and an edit action.</summary>
    public class HtmlModule : PortalModuleBase, IActionable
    {
        protected Literal lblContent;

        protected void Page_Load(object sender, EventArgs e)
        {
            HtmlTextInfo text = new HtmlTextController().GetHtmlText(ModuleId);
            string html = text == null ? "" : HttpUtility.HtmlDecode(text.DeskTopHTML);
            if (Convert.ToString(Settings["ReplaceTokens"]) == "True") html = new DotNetNuke.Services.Tokens.TokenReplace().ReplaceEnvironmentTokens(html);
            lblContent.Text = html;
        }

        public ModuleActionCollection ModuleActions
        {
            get
            {
                ModuleActionCollection actions = new ModuleActionCollection();
                actions.Add(GetNextActionID(), "Edit Text", ModuleActionType.AddContent, "", "", EditUrl(), false, SecurityAccessLevel.Edit, true, false);
                return actions;
            }
        }
    }

    /// <summary>The edit control: the text and its summary.</summary>
    public class EditHtml : PortalModuleBase
    {
        protected DotNetNuke.UI.UserControls.TextEditor txtDesktopHTML;
        protected TextBox txtDesktopSummary;
        protected LinkButton cmdUpdate;
        protected LinkButton cmdCancel;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (IsPostBack) return;
            HtmlTextInfo text = new HtmlTextController().GetHtmlText(ModuleId);
            if (text == null) return;
            txtDesktopHTML.Text = text.DeskTopHTML;
            txtDesktopSummary.Text = text.DesktopSummary;
        }

        protected void cmdUpdate_Click(object sender, EventArgs e)
        {
            HtmlTextController controller = new HtmlTextController();
            HtmlTextInfo text = controller.GetHtmlText(ModuleId);
            if (text == null)
                controller.AddHtmlText(new HtmlTextInfo { ModuleId = ModuleId, DeskTopHTML = txtDesktopHTML.Text, DesktopSummary = txtDesktopSummary.Text, CreatedByUser = UserId });
            else
            {
                text.DeskTopHTML = txtDesktopHTML.Text;
                text.DesktopSummary = txtDesktopSummary.Text;
                controller.UpdateHtmlText(text);
            }
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId), true);
        }

        protected void cmdCancel_Click(object sender, EventArgs e)
        {
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId), true);
        }
    }

    /// <summary>The module's settings: whether tokens in the text are replaced.</summary>
    public class Settings : ModuleSettingsBase
    {
        protected CheckBox chkReplaceTokens;

        public override void LoadSettings()
        {
            chkReplaceTokens.Checked = Convert.ToString(Settings["ReplaceTokens"]) == "True";
        }

        public override void UpdateSettings()
        {
            new ModuleController().UpdateModuleSetting(ModuleId, "ReplaceTokens", chkReplaceTokens.Checked.ToString());
        }
    }
}
