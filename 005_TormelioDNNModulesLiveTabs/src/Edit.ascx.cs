/*
 * Runs the edit screen of one LiveTabs module instance. A user picks a preview locale, then a tab
 * of that locale, and edits the tab's settings, its role permissions and the modules embedded in
 * it, or reorders tabs and embedded modules. The editing handlers share one round trip: GetModule
 * loads the stored LiveTabs object, the handler changes it in memory, WriteModule saves it, and
 * the lists are rebound so the screen shows the saved state. Between postbacks, lbTabs holds the
 * selected tab's id, and lbModules's index matches a position in that tab's iModules list.
 * InitializeJS, SetTabIndex and a cookie decide which admin jQuery UI tab the browser shows after
 * each postback.
 */
using System;
using System.Web;
using System.Net;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using DotNetNuke;
using DotNetNuke.Entities;
using DotNetNuke.Common;
using DotNetNuke.Framework;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Security;
using DotNetNuke.Security.Roles;
using DotNetNuke.Services.Localization;
using DotNetNuke.UI.Skins;
using DotNetNuke.UI.Skins.Controls;
using System.Reflection;

namespace Tormelio.DNN.Modules.LiveTabs
{
    public partial class Edit : PortalModuleBase
    {
        /// <summary>
        /// Used only by LinkJSCSS to build the theme stylesheet path,
        /// desktopmodules/LiveTabs/Themes/Default/Default.css.
        /// </summary>
        private string DesktopModuleFolderName = "LiveTabs";

        /// <summary>
        /// Initialize runs only on the first request, so postbacks keep the selections held in view
        /// state. Scripts and the stylesheet are registered on every request because such
        /// registrations last for one response only.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack) Initialize();

            LinkJSCSS();
            InitializeJS();

            //Hack for an issue in DNN 5.1.3 and 5.1.4 with the html editor bug
            Page.ClientScript.RegisterOnSubmitStatement(GetType(), "AjaxEditorHack", "for ( var i = 0; i < parent.frames.length; ++i ) if ( parent.frames[i].FCK ) parent.frames[i].FCK.UpdateLinkedField();");
        }

        /// <summary>
        /// Copies the form fields into the tab whose id is selected in lbTabs, saves the whole
        /// module, then rebinds by that id so the same tab stays selected. Does nothing when no tab
        /// is selected.
        /// </summary>
        protected void cmdUpdate_Click(object sender, EventArgs e)
        {
            if (lbTabs.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();
                Tab tab = livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value));

                tab.TabName = tbTabName.Text.Trim();
                tab.SearchSummary = tbSearchSummary.Text.Trim();
                tab.Searchable = cbSearchable.Checked;
                tab.Locale = ddlLocales.SelectedItem.Value;
                tab.LoadOnDemand = cbLoadOnDemand.Checked;

                // BindTab compares a tab's Breakline with this exact default string to decide
                // whether the customize box is checked, so the two literals must stay identical.
                if (cbCustomizeBreakline.Checked) tab.Breakline = tbBreakline.Text.Trim();
                else tab.Breakline = "<hr noshade size=\"1\"/>";

                // A null header means no header. BindTab treats null or empty as unchecked and
                // hides the header editor.
                if (cbShowTabHeader.Checked) tab.TabHeader = tbTabHeader.Text.Trim();
                else tab.TabHeader = null;

                // When the text section is off, the stored content is dropped and WrapModules is
                // forced to false, so a tab without text never keeps the wrap flag.
                if (cbShowTextHtml.Checked)
                {
                    tab.Content = tbContent.Text;
                    tab.WrapModules = cbWrapModules.Checked;
                }
                else
                {
                    tab.Content = null;
                    tab.WrapModules = false;
                }

                // The permission list is rebuilt from the checked items. Values are role ids as
                // strings, including the "-2" (All Users) and "-1" (Unauthenticated Users) entries
                // added in BindTabPermissions.
                tab.Permissions.Clear();
                foreach (ListItem li in cblPermissions.Items)
                {
                    if (li.Selected) tab.Permissions.Add(li.Value);
                }


                livetabs.UpdateTab(tab);
                WriteModule(livetabs);
                // Rebinding by id rather than by position keeps this tab selected after the list
                // is rebuilt.
                BindTabs(tab.TabId.ToString());
                Skin.AddModuleMessage(this, "Tab updated...", ModuleMessage.ModuleMessageType.GreenSuccess);
            }
        }
       
        /// <summary>
        /// Runs on first load and again when the preview locale changes. Clearing the attributes
        /// first removes anything set earlier, so each button carries only its browser confirm
        /// prompt. BindTabs(0) selects the first tab of the preview locale, and BindPages(TabId)
        /// preselects the page that hosts this module and lists that page's modules.
        /// </summary>
        private void Initialize()
        {
            //These messages are located here and not in the localizations file because the Ajax messes up localization at first
            ibDeleteTab.Attributes.Clear();
            ibDeleteTab.Attributes.Add("onclick", "return confirm('Are you sure you want to delete this Tab?')");

            ibCopyTab.Attributes.Clear();
            ibCopyTab.Attributes.Add("onclick", "return confirm('Are you sure you want to copy this Tab?')");

            ibRemoveModule.Attributes.Clear();
            ibRemoveModule.Attributes.Add("onclick", "return confirm('Are you sure you want to remove this Module?')");

            BindTabs(0);
            BindPages(TabId);
        }

        protected void bCreateTab_Click(object sender, EventArgs e)
        {
            // A name that is empty or only whitespace creates nothing.
            if (!String.IsNullOrEmpty(tbNewTabName.Text.Trim()))
            {
                LiveTabs livetabs = GetModule();
                // This local TabId hides the page's TabId property within this method and holds
                // the new LiveTabs tab id.
                Int32 TabId = livetabs.GetNextTabId();

                // The new tab takes the locale chosen in the preview dropdown, so it appears in
                // the filtered list that BindTabs shows and can be selected by id.
                livetabs.Tabs.Add(new Tab(TabId, tbNewTabName.Text.Trim(), ddlLocalePreview.SelectedItem.Value));

                WriteModule(livetabs);

                tbNewTabName.Text = "";
                BindTabs(TabId.ToString());
            }
        }

        /// <summary>
        /// After the tab is removed by id, the row above the deleted one is selected. SelectedIndex
        /// is read before rebinding, so it still refers to the old list. For example, deleting the
        /// first row passes -1, which BindTabs(int) applies and so clears the selection and hides
        /// panTab.
        /// </summary>
        protected void bDeleteTab_Click(object sender, ImageClickEventArgs e)
        {
            if (lbTabs.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();

                livetabs.RemoveTab(Int32.Parse(lbTabs.SelectedItem.Value));

                WriteModule(livetabs);

                BindTabs(lbTabs.SelectedIndex - 1);
            }
        }

        /// <summary>
        /// Also called directly, with null arguments, by both BindTabs overloads after they set a
        /// selection. The list position is passed to BindTab, which writes it into the JavaScript
        /// link as the jQuery UI tab index.
        /// </summary>
        protected void lbTabs_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lbTabs.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();
                BindTab(livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)), lbTabs.SelectedIndex);
                panTab.Visible = true;

                SetTabIndex(0);
            }
            else panTab.Visible = false;
        }

        /// <summary>
        /// Shows or hides the text section, then registers a script that keeps admin tab 1 open
        /// after the postback.
        /// </summary>
        protected void cbShowTextHtml_CheckedChanged(object sender, EventArgs e)
        {
            ShowTextHtml();
            SetTabIndex(1);
        }

        /// <summary>
        /// Reads cbShowTextHtml.Checked, so BindTab sets the checkbox before calling this.
        /// </summary>
        private void ShowTextHtml()
        {
            if (cbShowTextHtml.Checked)
            {
                panShowTextHtml.Visible = true;
                cbWrapModules.Visible = true;
                lWrapModules.Visible = true;
            }
            else
            {
                panShowTextHtml.Visible = false;
                cbWrapModules.Visible = false;
                lWrapModules.Visible = false;
            }
        }

        /// <summary>
        /// Lists the modules of the newly chosen page and keeps admin tab 2 open.
        /// </summary>
        protected void ddlPages_SelectedIndexChanged(object sender, EventArgs e)
        {
            BindPageModules();

            SetTabIndex(2);
        }

        /// <summary>
        /// The dropdown value comes from DisplayModuleInfo.ModuleIDTabID. For example, "57-31"
        /// gives ModuleId 57 on page 31. The title is the text before the first '-'.
        /// DisplayTitleFriendlyName strips hyphens from the title and friendly name, so for the
        /// text "News - Text/HTML" the stored title is "News".
        /// </summary>
        protected void bAddModule_Click(object sender, EventArgs e)
        {
            if (lbTabs.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();

                String ModuleID_PageID = ddlModules.SelectedItem.Value;
                int ModuleId = Int32.Parse(ModuleID_PageID.Split(new Char[] { '-' })[0]);
                int TabId = Int32.Parse(ddlModules.SelectedItem.Value.Split(new Char[] { '-' })[1]);

                Tab tab = livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value));

                tab.iModules.Add(new iModule(ModuleId, TabId, ddlModules.SelectedItem.Text.Split(new Char[] { '-' })[0].Trim()));

                // When the chosen module sits on the same page as this module, it is moved into
                // the pane that holds this module.
                if (TabId == this.TabId)
                {
                    ModuleInfo mi = new ModuleController().GetModule(ModuleId, TabId); //module to move
                    ModuleInfo cm = new ModuleController().GetModule(this.ModuleId, this.TabId); //this module

                    //Move the item into this module's pane
                    new ModuleController().UpdateModuleOrder(mi.TabID, mi.ModuleID, -1, cm.PaneName);
                }

                livetabs.UpdateTab(tab);
                WriteModule(livetabs);
                // Selects the newly appended last entry. Rebinding the page modules then drops the
                // added module from ddlModules through FilterEmbeddedModule.
                BindTabModules(tab, tab.iModules.Count - 1);
                BindPageModules();
            }
            SetTabIndex(2);
        }

        protected void bTabUp_Click(object sender, ImageClickEventArgs e)
        {
            // The first row cannot move up.
            if (lbTabs.SelectedIndex > 0)
            {
                LiveTabs livetabs = GetModule();
                // Moving up: the tab is taken out and put back in front of the tab listed above
                // it, which other locales' tabs may stand between. Example: from [A,B,C] with B
                // selected, Remove(B) gives [A,C]; inserting at A's index gives [B,A,C].
                Tab tab = livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value));
                livetabs.Tabs.Remove(tab);
                // GetTabIndex runs after Remove, so it gives the neighbour's position in the
                // shortened full list, which is where the tab must go.
                livetabs.Tabs.Insert(livetabs.GetTabIndex(Int32.Parse(lbTabs.Items[lbTabs.SelectedIndex - 1].Value)), tab);

                WriteModule(livetabs);

                // In the preview list the moved tab now sits one row higher, so selecting
                // SelectedIndex - 1 keeps it selected.
                BindTabs(lbTabs.SelectedIndex - 1);
            }
        }

        protected void bTabDown_Click(object sender, ImageClickEventArgs e)
        {
            // Requires a selection that is not the last row.
            if (lbTabs.SelectedIndex < lbTabs.Items.Count - 1 && lbTabs.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();
                // Moving down: the tab is taken out and put back just after the tab listed below
                // it. Example: from [A,B,C] with A selected, Remove(A) gives [B,C]; inserting after
                // B gives [B,A,C].
                Tab tab = livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value));
                livetabs.Tabs.Remove(tab);
                // Adding 1 places the tab just after its neighbour in the full list.
                livetabs.Tabs.Insert(livetabs.GetTabIndex(Int32.Parse(lbTabs.Items[lbTabs.SelectedIndex + 1].Value)) + 1, tab);

                WriteModule(livetabs);

                // The moved tab is now one row lower, so SelectedIndex + 1 keeps it selected.
                BindTabs(lbTabs.SelectedIndex + 1);
            }
        }

        /// <summary>
        /// lbModules is bound to iModules in stored order, so its index is the iModules position to
        /// remove. Afterwards the previous entry is selected, and removing the first entry passes
        /// -1, which clears the selection. The page modules are relisted so the removed module can
        /// be chosen again.
        /// </summary>
        protected void bRemoveModule_Click(object sender, ImageClickEventArgs e)
        {
            if (lbModules.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();
                // The tab is found by the id of the selected item, since the list shows only the
                // tabs of the preview locale.
                livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules.RemoveAt(lbModules.SelectedIndex);

                WriteModule(livetabs);

                BindTabModules(livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)), lbModules.SelectedIndex - 1);
                BindPageModules();
            }
            SetTabIndex(2);
        }

        /// <summary>
        /// Moves the entry down by inserting it two places ahead and then removing the original,
        /// which has not shifted. Example: [A,B,C] with B at 1; Insert(3, B) gives [A,B,C,B], and
        /// RemoveAt(1) gives [A,C,B].
        /// </summary>
        protected void bModuleDown_Click(object sender, ImageClickEventArgs e)
        {
            if (lbModules.SelectedIndex < lbModules.Items.Count - 1 && lbModules.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();

                livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules.Insert(lbModules.SelectedIndex + 2, livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules[lbModules.SelectedIndex]);
                livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules.RemoveAt(lbModules.SelectedIndex);

                WriteModule(livetabs);

                BindTabModules(livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)), lbModules.SelectedIndex + 1);
            }
            SetTabIndex(2);
        }

        protected void bModuleUp_Click(object sender, ImageClickEventArgs e)
        {
            // The first entry cannot move up.
            if (lbModules.SelectedIndex > 0)
            {
                LiveTabs livetabs = GetModule();
                // The entry is inserted one place earlier, which shifts the original one position
                // back, hence RemoveAt(index + 1). Example: [A,B,C] with C at 2; Insert(1, C)
                // gives [A,C,B,C], and RemoveAt(3) gives [A,C,B].
                livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules.Insert(lbModules.SelectedIndex - 1, livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules[lbModules.SelectedIndex]);
                livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules.RemoveAt(lbModules.SelectedIndex + 1);

                WriteModule(livetabs);

                BindTabModules(livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)), lbModules.SelectedIndex - 1);
            }
            SetTabIndex(2);
        }

        /// <summary>
        /// Checks the trimmed tag name against the embedded modules of every tab in this LiveTabs
        /// instance, in all locales, because the loaded list is unfiltered. Entries with the same
        /// ModuleId as the edited one are skipped, so one module embedded in several tabs may share
        /// its tag. Saves and reports success only when no other module uses the name.
        /// </summary>
        protected void bUpdateTagName_Click(object sender, EventArgs e)
        {
            bool unique = true;

            if (lbModules.SelectedIndex == -1)
            {
                SetTabIndex(2);
                return;
            }

            LiveTabs livetabs = GetModule();

            Tab tab = livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value));

            //The TagName must be unique for jQuery to work so there needs to be a check
            foreach (Tab item in livetabs.Tabs)
            {
                // Once a duplicate is found, the outer loop still runs to its end, but this flag
                // skips the remaining inner scans.
                if (unique)
                {
                    foreach (iModule module in item.iModules)
                    {
                        if (module.TagName != null && module.TagName == tbTagName.Text.Trim() && module.ModuleId != tab.iModules[lbModules.SelectedIndex].ModuleId)
                        {
                            unique = false;
                            break;
                        }
                    }
                }
            }

            if (unique)
            {
                tab.iModules[lbModules.SelectedIndex].TagName = tbTagName.Text.Trim();
                WriteModule(livetabs);
                Skin.AddModuleMessage(this, "Tag Name updated...", ModuleMessage.ModuleMessageType.GreenSuccess);
            }
            else Skin.AddModuleMessage(this, "Tag Name must be unique for each module...", ModuleMessage.ModuleMessageType.RedError);

            SetTabIndex(2);
        }

        /// <summary>
        /// Shows the stored tag name of the selected embedded module, using the shared
        /// list-to-iModules index.
        /// </summary>
        protected void lbModules_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lbModules.SelectedIndex > -1)
            {
                LiveTabs livetabs = GetModule();

                tbTagName.Text = livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)).iModules[lbModules.SelectedIndex].TagName;
                SetTabIndex(2);
            }
            else tbTagName.Text = "";
        }

        /// <summary>
        /// Initialize rebinds the tabs with the new preview value and resets the page dropdown to
        /// the host page.
        /// </summary>
        protected void ddlLocalePreview_SelectedIndexChanged(object sender, EventArgs e)
        {
            Initialize();
        }

        /// <summary>
        /// Only toggles visibility. cmdUpdate_Click reads the checkbox to choose between the custom
        /// and the default break line.
        /// </summary>
        protected void cbCustomizeBreakline_CheckedChanged(object sender, EventArgs e)
        {
            if (cbCustomizeBreakline.Checked) tbBreakline.Visible = true;
            else tbBreakline.Visible = false;
        }

        /// <summary>
        /// The forwarded handlers do not read their arguments, so the null event args go unused.
        /// </summary>
        protected void ibCreateTab_Click(object sender, ImageClickEventArgs e)
        {
            bCreateTab_Click(this, null);
        }

        protected void ibAddModule_Click(object sender, ImageClickEventArgs e)
        {
            bAddModule_Click(this, null);
        }

        protected void ibUpdate_Click(object sender, ImageClickEventArgs e)
        {
            cmdUpdate_Click(this, null);
        }

        protected void ibCanel_Click(object sender, ImageClickEventArgs e)
        {
            cmdCancel_Click(this, null);
        }

        /// <summary>
        /// Leaves the edit screen without saving. Passing true ends the current response after the
        /// redirect.
        /// </summary>
        protected void cmdCancel_Click(object sender, EventArgs e)
        {
            Response.Redirect(Globals.NavigateURL(), true);
        }

        /// <summary>
        /// Only toggles visibility. cmdUpdate_Click stores the header only when the box is checked.
        /// </summary>
        protected void cbShowTabHeader_CheckedChanged(object sender, EventArgs e)
        {
            if (cbShowTabHeader.Checked) tbTabHeader.Visible = true;
            else tbTabHeader.Visible = false;
        }

        protected void ibUpdateTagName_Click(object sender, ImageClickEventArgs e)
        {
            bUpdateTagName_Click(this, null);
        }

        /// <summary>
        /// Lists the portal roles and puts two pseudo entries on top. Because each is inserted at
        /// 0, "All Users" (-2) ends above "Unauthenticated Users" (-1). Administrators, when
        /// present, is checked and disabled. An empty permission list is shown as All Users. Stored
        /// role ids with no matching item are ignored.
        /// </summary>
        private void BindTabPermissions(Tab tab)
        {
            cblPermissions.DataSource = new RoleController().GetPortalRoles(PortalId);
            cblPermissions.DataTextField = "RoleName";
            cblPermissions.DataValueField = "RoleID";
            cblPermissions.DataBind();
            cblPermissions.Items.Insert(0, new ListItem("Unauthenticated Users", "-1"));
            cblPermissions.Items.Insert(0, new ListItem("All Users", "-2"));
            if (cblPermissions.Items.FindByText("Administrators") != null)
            {
                cblPermissions.Items.FindByText("Administrators").Selected = true;
                cblPermissions.Items.FindByText("Administrators").Enabled = false;
            }


            if (tab.Permissions.Count == 0) cblPermissions.Items.FindByValue("-2").Selected = true;
            foreach (string role in tab.Permissions)
            {
                if (cblPermissions.Items.FindByValue(role) != null) cblPermissions.Items.FindByValue(role).Selected = true;
            }
        }

        /// <summary>
        /// Fills the tab's locale dropdown with the cultures plus "all" and "fall" entries on top,
        /// then selects the tab's locale when it is listed.
        /// </summary>
        private void BindTabLocales(string Locale)
        {
            Localization.LoadCultureDropDownList(ddlLocales, CultureDropDownTypes.DisplayName, Locale);
            ddlLocales.Items.Insert(0, new ListItem(Localization.GetString("FallbackLocale", LocalResourceFile), "fall"));
            ddlLocales.Items.Insert(0, new ListItem(Localization.GetString("AllLocales", LocalResourceFile), "all"));

            if (ddlLocales.Items.FindByValue(Locale) != null)
                ddlLocales.Items.FindByValue(Locale).Selected = true;
        }

        /// <summary>
        /// Same as BindTabLocales but for the preview dropdown. BindTabs calls it only while that
        /// dropdown is still empty.
        /// </summary>
        private void BindLocales(string Locale)
        {
            Localization.LoadCultureDropDownList(ddlLocalePreview, CultureDropDownTypes.DisplayName, Locale);
            ddlLocalePreview.Items.Insert(0, new ListItem(Localization.GetString("FallbackLocale", LocalResourceFile), "fall"));
            ddlLocalePreview.Items.Insert(0, new ListItem(Localization.GetString("AllLocales", LocalResourceFile), "all"));

            if (ddlLocalePreview.Items.FindByValue(Locale) != null)
                ddlLocalePreview.Items.FindByValue(Locale).Selected = true;
        }

        /// <summary>
        /// On the first bind the preview dropdown is empty, so the culture falls back to "all" and
        /// the dropdown is filled. Tabs of other locales are removed from the freshly loaded
        /// object. Walking backwards keeps RemoveAt from skipping items. This trimmed object is
        /// bound here and not written back. Example: with tabs [en-US, all, de-DE] and preview
        /// "all", only the "all" tab is listed.
        /// </summary>
        private void BindTabs()
        {
            string culture;

            if (ddlLocalePreview.Items.Count > 0)
                culture = ddlLocalePreview.SelectedItem.Value.ToLower();
            else
            {
                culture = "all";
                BindLocales(culture);
            }

            LiveTabs livetabs = GetModule();

            for (int i = livetabs.Tabs.Count - 1; i>=0; i--)
            {
                Tab tab = livetabs.Tabs[i];
                // Both sides are lowercased, so "en-US" matches a dropdown value of "en-US" after
                // ToLower.
                if (tab.Locale.ToLower() != culture)
                    livetabs.Tabs.RemoveAt(i);
            }

            lbTabs.DataSource = livetabs.Tabs;
            lbTabs.DataValueField = "TabId";
            lbTabs.DataTextField = "TabName";
            lbTabs.DataBind();
        }

        /// <summary>
        /// Selects by position and falls back to the first row when the index is past the end. An
        /// index of -1 passes the check and clears the selection. Setting SelectedIndex in code
        /// raises no event, so the handler is called by hand.
        /// </summary>
        private void BindTabs(int Index)
        {
            BindTabs();

            if (lbTabs.Items.Count - 1 >= Index)
                lbTabs.SelectedIndex = Index;
            else if (lbTabs.Items.Count > 0)
                lbTabs.SelectedIndex = 0;

            lbTabs_SelectedIndexChanged(this, null);
        }

        /// <summary>
        /// Selects by tab id and falls back to the first row when the id is not in the filtered
        /// list, for example a tab of another locale.
        /// </summary>
        private void BindTabs(string TabId)
        {
            BindTabs();

            if (lbTabs.Items.FindByValue(TabId) != null)
                lbTabs.Items.FindByValue(TabId).Selected = true;
            else if (lbTabs.Items.Count > 0)
                lbTabs.SelectedIndex = 0;

            lbTabs_SelectedIndexChanged(this, null);
        }

        /// <summary>
        /// Index is the tab's position in the preview list, used as the jQuery UI tab index in the
        /// JavaScript link.
        /// </summary>
        private void BindTab(Tab tab, int Index)
        {
            cbSearchable.Checked = tab.Searchable;
            tbSearchSummary.Text = tab.SearchSummary;
            tbTabName.Text = tab.TabName;
            tbBreakline.Text = tab.Breakline;

            // LiveTabId is the module id and tab id joined as text, so ModuleId 412 and tab 3 give
            // "4123". Language is appended for every locale except "all".
            if (tab.Locale.ToLower() != "all") tbTabLink.Text = Globals.NavigateURL(TabId, "", "LiveTabId=" + ModuleId.ToString() + tab.TabId.ToString() + "&Language=" + tab.Locale);
            else tbTabLink.Text = Globals.NavigateURL(TabId, "", "LiveTabId=" + ModuleId.ToString() + tab.TabId.ToString());

            tbTabLinkHtmlCode.Text = "<a href=\"" + tbTabLink.Text + "\">" + tab.TabName + "</a>";

            tbJavascriptLink.Text = "<a href=\"#\" onclick=\"jQuery('#LiveTabsWrapper" + ModuleId.ToString() + "').tabs('select'," + Index.ToString() + "); return false;\">" + tab.TabName + "</a>";

            // With no header, the hidden editor holds an empty paragraph for when the header is
            // switched on.
            if (string.IsNullOrEmpty(tab.TabHeader))
            {
                cbShowTabHeader.Checked = false;
                tbTabHeader.Visible = false;
                tbTabHeader.Text = "<p>&#160;</p>";
            }
            else
            {
                cbShowTabHeader.Checked = true;
                tbTabHeader.Visible = true;
                tbTabHeader.Text = tab.TabHeader;
            }

            cbLoadOnDemand.Checked = tab.LoadOnDemand;

            // Matches the default literal written by cmdUpdate_Click.
            if (tab.Breakline == "<hr noshade size=\"1\"/>")
            {
                cbCustomizeBreakline.Checked = false;
                tbBreakline.Visible = false;
            }
            else
            {
                cbCustomizeBreakline.Checked = true;
                tbBreakline.Visible = true;
            }

            // The checkbox is set before ShowTextHtml because that method reads it.
            if (!string.IsNullOrEmpty(tab.Content))
            {
                cbShowTextHtml.Checked = true;
                ShowTextHtml();
                tbContent.Text = tab.Content;
                cbWrapModules.Checked = tab.WrapModules;
            }
            else
            {
                cbShowTextHtml.Checked = false;
                cbWrapModules.Checked = false;
                ShowTextHtml();
                tbContent.Text = "<p>&#160;</p>";
            }

            BindTabPermissions(tab);
            BindTabLocales(tab.Locale);
            BindTabModules(tab);

            // The cookie is the one the jQuery UI tabs cookie option in InitializeJS writes. Its
            // value is the admin tab index last shown, and it is reselected here.
            HttpCookie cookie = Request.Cookies["LiveTabsEdit" + ModuleId.ToString()];

            if (cookie != null)
                SetTabIndex(Int32.Parse(Server.HtmlEncode(cookie.Value)));
        }

        /// <summary>
        /// Binds iModules in stored order, so a list position equals an iModules index, which
        /// removal, reordering and tag editing rely on. Also clears the tag name box.
        /// </summary>
        private void BindTabModules(Tab tab)
        {
            lbModules.DataSource = tab.iModules;
            lbModules.DataTextField = "ModuleTitle";
            lbModules.DataValueField = "ModuleID";
            lbModules.DataBind();

            tbTagName.Text = "";
        }

        /// <summary>
        /// A SelectedIndex of -1 clears the selection.
        /// </summary>
        private void BindTabModules(Tab tab, int SelectedIndex)
        {
            BindTabModules(tab);

            if (lbModules.Items.Count + 1 >= SelectedIndex)
                lbModules.SelectedIndex = SelectedIndex;
        }

        /// <summary>
        /// Wraps a ModuleInfo for binding to ddlModules. The text comes from
        /// DisplayTitleFriendlyName and the value from ModuleIDTabID, which bAddModule_Click splits
        /// on '-'.
        /// </summary>
        public class DisplayModuleInfo
        {
            public ModuleInfo _ModuleInfo;

            public DisplayModuleInfo(ModuleInfo moduleInfo)
            {
                _ModuleInfo = moduleInfo;
            }

            /// <summary>
            /// Removes from mods every module already embedded in a tab of any given LiveTabs
            /// instance whose locale equals currentTab's locale or is "all". The backward walk
            /// keeps RemoveAt from disturbing indices not yet visited, and the remove flag stops an
            /// entry being removed twice. Example: a module embedded in an "all" tab is hidden for
            /// every tab, while one embedded in a de-DE tab is hidden only when editing a de-DE
            /// tab.
            /// </summary>
            public static void FilterEmbeddedModule(List<LiveTabs> LiveTabsList, ArrayList mods, Tab currentTab)
            {
                for (int i = mods.Count - 1; i >= 0; i--)
                {
                    bool remove = false;
                    DisplayModuleInfo mod = (DisplayModuleInfo)mods[i];

                    foreach (LiveTabs liveTabs in LiveTabsList)
                    {
                        foreach (Tab tab in liveTabs.Tabs)
                        {
                            if (!remove)
                            {
                                foreach (iModule module in tab.iModules)
                                {
                                    if (module.ModuleId == mod._ModuleInfo.ModuleID && (currentTab.Locale == tab.Locale || tab.Locale == "all"))
                                    {
                                        mods.RemoveAt(i);
                                        remove = true;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }


            /// <summary>
            /// Hyphens are stripped so the first '-' in the text separates the title. Example:
            /// title "Q-A" with friendly name "Text/HTML" gives "QA - Text/HTML", and an untitled
            /// module gives "No Title - Text/HTML".
            /// </summary>
            public string DisplayTitleFriendlyName
            {
                get { return (String.IsNullOrEmpty(_ModuleInfo.ModuleTitle) ? "No Title - " + _ModuleInfo.DesktopModule.FriendlyName : _ModuleInfo.ModuleTitle.Replace("-", "") + " - " + _ModuleInfo.DesktopModule.FriendlyName.Replace("-", "")); }
            }

            /// <summary>
            /// Module id, then page id, joined by a hyphen, for example "57-31".
            /// </summary>
            public string ModuleIDTabID
            {
                get { return _ModuleInfo.ModuleID.ToString().Trim() + "-" + _ModuleInfo.TabID.ToString(); }
            }
        }

        /// <summary>
        /// Lists the modules of the page chosen in ddlPages that can be embedded: it leaves out
        /// this module and deleted modules, then applies FilterEmbeddedModule with every LiveTabs
        /// instance on the host page. The locale comes from the selected tab, or from the first
        /// stored (unfiltered) tab when none is selected. The add button is disabled when nothing
        /// is left.
        /// </summary>
        private void BindPageModules()
        {
            if (ddlPages.SelectedIndex > -1)
            {
                ModuleController moduleController = new ModuleController();
                ArrayList mods = moduleController.GetPortalTabModules(PortalId, Int32.Parse(ddlPages.SelectedItem.Value));

                ArrayList filteredMods = new ArrayList();

                foreach (ModuleInfo module in mods)
                {
                    //Remove this module from the list so that a module cannot embed itself
                    if (module.ModuleID != ModuleId && !module.IsDeleted) filteredMods.Add(new DisplayModuleInfo(module));
                }

                //Remove any modules that have been added to prevent circular references
                LiveTabs livetabs = LiveTabs.GetModule(ModuleId);

                if (lbTabs.SelectedItem != null) DisplayModuleInfo.FilterEmbeddedModule(GetAllLiveTabsOnPage(), filteredMods, livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value)));
                else if (lbTabs.Items.Count > 0) DisplayModuleInfo.FilterEmbeddedModule(GetAllLiveTabsOnPage(), filteredMods, livetabs.Tabs[0]);

                ddlModules.DataSource = filteredMods;
                ddlModules.DataTextField = "DisplayTitleFriendlyName";
                ddlModules.DataValueField = "ModuleIDTabID";
                ddlModules.DataBind();

                if (ddlModules.Items.Count > 0) bAddModule.Enabled = true;
                else bAddModule.Enabled = false;
            }
        }

        /// <summary>
        /// Loads the stored LiveTabs data for this module instance. Each editing handler starts
        /// with it and ends with WriteModule.
        /// </summary>
        private LiveTabs GetModule()
        {
            DataAccess dataAccess = new DataAccess();

            return dataAccess.GetModule(ModuleId);
        }

        /// <summary>
        /// Writes the whole LiveTabs object under this ModuleId. Handlers call it before rebinding
        /// so the rebinding reads the saved state.
        /// </summary>
        private void WriteModule(LiveTabs livetabs)
        {
            DataAccess dataAccess = new DataAccess();

            dataAccess.WriteModule(ModuleId, livetabs);
        }

        /// <summary>
        /// Builds an absolute URL from the request's scheme, its Authority (host and port) and the
        /// application path joined with relativeUrl.
        /// </summary>
        public string GetAbsURL(string relativeUrl)
        {
            if (Request.IsSecureConnection) return string.Format("https://{0}{1}", Request.Url.Authority, Page.ResolveUrl(Globals.ApplicationPath + relativeUrl));
            else return string.Format("http://{0}{1}", Request.Url.Authority, Page.ResolveUrl(Globals.ApplicationPath + relativeUrl));
        }

        /// <summary>
        /// Turns #LiveTabsAdminWrapper into jQuery UI tabs that remember the shown tab in the
        /// cookie LiveTabsEdit plus ModuleId, kept 30 days. The first load forces tab 0. Postbacks
        /// omit selected, so the cookie restores the last tab.
        /// </summary>
        private void InitializeJS()
        {
            if (IsPostBack) ScriptManager.RegisterStartupScript(this, GetType(), "LiveTabsInit" + ModuleId.ToString(), "<script> jQuery(document).ready(function() {jQuery('#LiveTabsAdminWrapper').tabs({cookie: { name:'LiveTabsEdit" + ModuleId.ToString() + "' , expires: 30 }})});</script>", false);
            else ScriptManager.RegisterStartupScript(this, GetType(), "LiveTabsInit" + ModuleId.ToString(), "<script> jQuery(document).ready(function() {jQuery('#LiveTabsAdminWrapper').tabs({selected: 0, cookie: { name:'LiveTabsEdit" + ModuleId.ToString() + "' , expires: 30 }})});</script>", false);
        }

        /// <summary>
        /// Registers a script selecting an admin tab by index. Callers use 0 after choosing a tab,
        /// 1 for the text section and 2 for embedded modules.
        /// </summary>
        private void SetTabIndex(int Index)
        {
            ScriptManager.RegisterStartupScript(this, GetType(), "LiveTabsSelect", "<script> jQuery('#LiveTabsAdminWrapper').tabs('select'," + Index.ToString() + "); </script>", false);
        }

        /// <summary>
        /// Clones the selected tab, gives the copy a new id and a " - Copy" suffix (for example
        /// "Intro" becomes "Intro - Copy"), empties the copy's embedded module list, appends it to
        /// the end and selects it.
        /// </summary>
        protected void ibCopyTab_Click(object sender, ImageClickEventArgs e)
        {
            if (lbTabs.SelectedItem != null)
            {
                LiveTabs livetabs = GetModule();
                Tab tab = livetabs.GetTab(Int32.Parse(lbTabs.SelectedItem.Value));
                Tab newTab = tab.Clone();
                Int32 TabId = livetabs.GetNextTabId();


                newTab.TabId = TabId;
                newTab.TabName += " - Copy";

                newTab.iModules.Clear();

                livetabs.Tabs.Add(newTab);

                WriteModule(livetabs);

                BindTabs(TabId.ToString());
            }

        }

        /// <summary>
        /// The flag starts true, and true means the bundled jquery.min.js gets registered. It turns
        /// false when the host uses hosted script, or when the DNN jQuery version with dots removed
        /// is at least 142 (for example "1.4.2" gives 142, and "1.3.2" gives 132, which keeps the
        /// flag). If reading or parsing the version throws, the flag stays true.
        /// </summary>
        private void LinkJSCSS()
        {
            bool useDNNjQuery = true;
            string dnnjQueryVersion = jQuery.Version;

            try
            {
                if (jQuery.UseHostedScript) useDNNjQuery = false;
                else if (Int32.Parse(dnnjQueryVersion.Replace(".", "")) >= 142) //Turn off for local jQuery because .askIf conflict with boxy in 4.6, but this issue does not seem to exist in local jQuery 1.4.2 and maybe not local jQuery 1.4.3
                {
                    jQuery.RequestRegistration(); //Increases compatibility with DNN and other modules because all modules use .NET AJAX
                    useDNNjQuery = false;
                }
            }
            catch { } //jQuery was not implemented yet

            //Use the included core jQuery if the user doesn't select a CDN version
            if (useDNNjQuery) ScriptManager.RegisterClientScriptBlock(this, GetType(), "JQueryCore", "<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.jquery.min.js") + "\" type=\"text/javascript\"></script>", false);

            // The jQuery UI scripts are always registered, core first and then the tabs widget,
            // with the cookie plugin after them, because the tabs widget needs the core.
            ScriptManager.RegisterClientScriptBlock(this, GetType(), "JQueryUICore", "<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.core.min.js") + "\" type=\"text/javascript\"></script>", false);

            ScriptManager.RegisterClientScriptBlock(this, GetType(), "JQueryEffectsCore", "<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.effects.core.min.js") + "\" type=\"text/javascript\"></script>", false);

            ScriptManager.RegisterClientScriptBlock(this, GetType(), "JQueryUITabs", "<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.tabs.min.js") + "\" type=\"text/javascript\"></script>", false);

            ScriptManager.RegisterClientScriptBlock(this, GetType(), "JQueryCookie", "<script src=\"" + Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.cookie.min.js") + "\" type=\"text/javascript\"></script>", false); //Needed for the Cookie (persistient tabs)

            Page.ClientScript.RegisterClientScriptBlock(GetType(), "LiveTabsTheme", "<link rel=\"stylesheet\" href=\"" + Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/Themes/Default/Default.css") + "\" type=\"text/css\" />");
        }

        /// <summary>
        /// Collects every non-deleted module on the host page whose ModuleDefID equals this
        /// module's, which includes this instance, and loads each one's LiveTabs data.
        /// BindPageModules passes the result to FilterEmbeddedModule so a module already embedded
        /// in any of them is not offered again.
        /// </summary>
        private List<LiveTabs> GetAllLiveTabsOnPage()
        {
            ModuleController moduleController = new ModuleController();
            ModuleInfo thisModule = moduleController.GetModule(ModuleId, TabId);
            ArrayList mods = moduleController.GetPortalTabModules(PortalId, TabId);

            //Filter Modules to only include this type of module
            ArrayList filteredMods = new ArrayList();
            foreach (ModuleInfo module in mods)
            {
                if (module.ModuleControl.ModuleDefID == thisModule.ModuleControl.ModuleDefID && !module.IsDeleted) filteredMods.Add(module);
            }

            List<LiveTabs> allModules = new List<LiveTabs>();
            DataAccess dataAccess = new DataAccess();

            foreach (ModuleInfo module in filteredMods)
            {
                allModules.Add(dataAccess.GetModule(module.ModuleID));
            }

            return allModules;
        }

        /// <summary>
        /// Fills the page list, preselects PageId when it is listed (Initialize passes the host
        /// page), then lists that page's modules.
        /// </summary>
        private void BindPages(int PageId)
        {
            BindPages();
            if (ddlPages.Items.FindByValue(PageId.ToString()) != null) ddlPages.Items.FindByValue(PageId.ToString()).Selected = true;
            
            BindPageModules();
        }

        private void BindPages()
        {
            // Item values are page TabIDs, which BindPageModules parses back to an int.
            ddlPages.DataSource = TabController.GetPortalTabs(PortalId, -1, false, "", true, false, false, false, true);
            ddlPages.DataTextField = "TabName";
            ddlPages.DataValueField = "TabID";
            ddlPages.DataBind();
        }
    }
}
