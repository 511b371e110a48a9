/*
 * Edits this module's settings: a jQuery checkbox stored as a module setting, and an import that
 * copies a CSS Tabs module's tabs into this module. On first load it restores the checkbox and
 * shows it on platform version 5.0 or later. If this module has no tabs yet, it lists the portal's
 * CSS Tabs modules and reveals the import option when any exist. Import reads the chosen module
 * through CSSModule.GetModule, converts its HTML and embedded-module tabs into Tab objects with
 * mapped role ids, and writes the result through DataAccess.
 */
using System;
using System.Collections;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Collections.Generic;
using DotNetNuke.UI.Skins.Controls;
using Microsoft.ApplicationBlocks.Data;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Portals;

namespace Tormelio.DNN.Modules.LiveTabs
{
    public partial class Settings : DotNetNuke.Entities.Modules.ModuleSettingsBase
    {

        public override void LoadSettings()
        {
            // Runs only on the first request; on postback the controls keep their posted and
            // view-state values.
            if (!(IsPostBack))
            {
                // UpdateSettings stores TRUE or FALSE; the comparison ignores case, and a missing
                // setting leaves the box unchecked.
                if (ModuleSettings["UseDNNJquery"] != null && ModuleSettings["UseDNNJquery"].ToString().ToUpper() == "TRUE")
                {
                    cbUseDNNJquery.Checked = true;
                }
                else
                {
                    cbUseDNNJquery.Checked = false;
                }

                // Dots and hyphens are stripped and the rest is parsed as a number, e.g. 05.00.00
                // gives 50000 and 04.09.05 gives 40905.
                if (Int32.Parse(PortalSettings.Version.Replace(".", "").Replace("-", "")) >= 50000)
                {
                    cbUseDNNJquery.Visible = true;
                    lUseDNNJquery.Visible = true;
                }

                // if this module has no tabs yet, look for CSS Tabs modules that can be imported
                DataAccess da = new DataAccess();
                if (da.GetModule(ModuleId).Tabs.Count == 0)
                {
                    GetPortalCSSTabs();
                }
            }
        }

        /// <summary>
        /// Saves only the jQuery setting; any exception thrown while saving is caught and not
        /// reported.
        /// </summary>
        public override void UpdateSettings()
        {
            try
            {
                DotNetNuke.Entities.Modules.ModuleController mc = new DotNetNuke.Entities.Modules.ModuleController();

                //**** CHECKBOXES, etc..
                if (cbUseDNNJquery.Checked)
                {
                    mc.UpdateModuleSetting(ModuleId, "UseDNNJquery", "TRUE"); 
                }
                else
                {
                    mc.UpdateModuleSetting(ModuleId, "UseDNNJquery", "FALSE");
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Sets the panel visible on every change of the checkbox, unchecking included.
        /// </summary>
        protected void cbImportCSSTabs_CheckedChanged(Object sender, EventArgs e)
        {
            panImportCSSTabs.Visible = true;
        }

        /// <summary>
        /// A tab that shows HTML becomes a tab with decoded content, and one that embeds an
        /// existing module becomes a tab referencing that module. Other kinds, such as external
        /// links or existing content, are not imported. ShowTextHtml is tested first, so it wins
        /// when both flags are set. New tabs are appended after this module's existing tabs.
        /// </summary>
        protected void bImportModule_Click(System.Object sender, System.EventArgs e)
        {
            try
            {
                // The dropdown value is the CSS Tabs module id set in GetPortalCSSTabs. When that
                // id has no stored row, GetModule returns an empty default module and only the two
                // options are copied.
                CSSTabs.CSSModule cssm = CSSTabs.CSSModule.GetModule(int.Parse(ddlCSSTabs.SelectedItem.Value));
                if (cssm != null)
                {
                    DataAccess da = new DataAccess();
                    LiveTabs dnnm = da.GetModule(ModuleId);
                    dnnm.SelectOnMouseover = cssm.AutoTabSelection;
                    dnnm.Persistence = cssm.TabPersistence;
                    foreach (Tormelio.DNN.Modules.LiveTabs.CSSTabs.CSSTab t in cssm.AllTabs)
                    {
                        if (t.ShowTextHtml)
                        {
                            // The new tab is looked up again by its id so its content, permissions
                            // and search fields can be set once it is in the list.
                            int NextTabId = dnnm.GetNextTabId();
                            dnnm.Tabs.Add(new Tab(NextTabId, t.TabName, "all"));
                            Tab tempTab = dnnm.GetTab(NextTabId);
                            tempTab.Content = Server.HtmlDecode(t.HTML);
                            tempTab.Permissions = MapPermissions(t);

                            if (!String.IsNullOrEmpty(t.SearchSummary))
                            {
                                tempTab.Searchable = true;
                                tempTab.SearchSummary = t.SearchSummary;
                            }
                        }
                        else if (t.ShowExistMod)
                        {
                            // These locals hide the control's ModuleId and TabId only inside this
                            // block; WriteModule below still receives this control's ModuleId.
                            int ModuleId = -1;
                            int TabId = -1;
                            String ModuleTitle = "";
                            // Both ids stay -1 when no tab module matches, and the tab is then
                            // skipped.
                            GetModuleInfo(t.TabModuleID, ref ModuleId, ref TabId, ref ModuleTitle);
                            if (ModuleId > -1 && TabId > -1)
                            {
                                int NextTabId = dnnm.GetNextTabId();
                                dnnm.Tabs.Add(new Tab(NextTabId, t.TabName, "all"));
                                Tab tempTab = dnnm.GetTab(NextTabId);
                                tempTab.Content = null;
                                tempTab.Permissions = MapPermissions(t);
                                tempTab.iModules.Add(new iModule(ModuleId,
                                    TabId, ModuleTitle));
                            }
                        }
                    }
                    da.WriteModule(ModuleId, dnnm);

                    DotNetNuke.UI.Skins.Skin.AddPageMessage(Page, "Success", "CSS Tabs module successfully imported...", "");
                    Common.Utility.AlertMsg(this, "CSS Tabs module successfully imported...");
                }
            }
            catch (Exception ex)
            {
                DotNetNuke.UI.Skins.Skin.AddPageMessage(Page, "Error", ex.Message, "");
                Common.Utility.AlertMsg(this, ex.Message);
            }
        }

        /// <summary>
        /// Walks every page of the portal and each module on it, listing undeleted modules whose
        /// friendly name is CSS Tabs as Page &gt; Module title, with the module id as the value.
        /// </summary>
        private void GetPortalCSSTabs()
        {
            DotNetNuke.Entities.Modules.ModuleController mc = new DotNetNuke.Entities.Modules.ModuleController();
            Dictionary<Int32, DotNetNuke.Entities.Tabs.TabInfo> tabs = new DotNetNuke.Entities.Tabs.TabController().GetTabsByPortal(PortalId);
            ListItemCollection lic = new ListItemCollection();
            foreach (DotNetNuke.Entities.Tabs.TabInfo t in tabs.Values)
            {
                Dictionary<Int32, DotNetNuke.Entities.Modules.ModuleInfo> mods = mc.GetTabModules(t.TabID);
                foreach (DotNetNuke.Entities.Modules.ModuleInfo m in mods.Values)
                {
                    if (m.FriendlyName=="CSS Tabs" && !m.IsDeleted)
                    {
                        lic.Add(new ListItem(t.TabName + " > " + m.ModuleTitle, m.ModuleID.ToString()));
                    }
                }
            }
            ddlCSSTabs.DataSource = lic;
            ddlCSSTabs.DataTextField = "Text";
            ddlCSSTabs.DataValueField = "Value";
            ddlCSSTabs.DataBind();

            // The import label and checkbox appear only when at least one CSS Tabs module was
            // found.
            if (ddlCSSTabs.Items.Count > 0)
                AllowCSSTabsImport();
        }

        private void AllowCSSTabsImport()
        {
            lImportCSSTabs.Visible = true;
            cbImportCSSTabs.Visible = true;
        }

        /// <summary>
        /// All Users comes first when the source tab names no role or names All Users, then the
        /// administrators' entry, followed by the role ids of the source tab's role names; names with
        /// no matching role on this portal are dropped.
        /// </summary>
        private ArrayList MapPermissions(Tormelio.DNN.Modules.LiveTabs.CSSTabs.CSSTab CSSTab)
        {
            ArrayList aPermissions = new ArrayList();
            DotNetNuke.Security.Roles.RoleController rc = new DotNetNuke.Security.Roles.RoleController();

            // Example: roles Editors (id 5) and Missing, with no Missing role on this portal, give
            // 0, 5; an empty list gives -2, 0.
            if (CSSTab.Permissions.Count == 0 || CSSTab.Permissions.Contains("All Users"))
                aPermissions.Add("-2");
            aPermissions.Add("0");
            foreach (String s in CSSTab.Permissions)
            {
                DotNetNuke.Security.Roles.RoleInfo ri = rc.GetRoleByName(PortalId, s);
                if (ri != null)
                    aPermissions.Add(ri.RoleID.ToString());
            }

            return aPermissions;
        }

        /// <summary>
        /// Linear search over all tab modules of the portal; the first match fills the ref
        /// arguments and returns, and no match leaves the caller's values unchanged.
        /// </summary>
        private void GetModuleInfo(int TabModuleId, ref int ModuleId, ref int TabId, ref String ModuleTitle)
        {
            DotNetNuke.Entities.Modules.ModuleController mc = new DotNetNuke.Entities.Modules.ModuleController();
            ArrayList modList = mc.GetAllTabsModules(PortalId, false);
            foreach (DotNetNuke.Entities.Modules.ModuleInfo m in modList)
            {
                if (m.TabModuleID == TabModuleId)
                {
                    ModuleId = m.ModuleID;
                    TabId = m.TabID;
                    ModuleTitle = m.ModuleTitle;
                    return;
                }
            }
        }
    }
}
