/*
 * Renders a DotNetNuke module as a jQuery UI tab set whose panels hold token-replaced HTML and
 * other DNN modules injected into placeholder divs. OnInit first checks the license through
 * ValidateApp. Only for Licensed or Trial status does it call Initialize (load settings, apply
 * theme overrides, locale and permission visibility) and HideModules. When at least one tab is
 * visible it then runs LinkJSCSS, InitializeJS, Render and InjectModules(true), and Page_Load
 * later injects the modules that need a full render. The livetabs, packer, lm and lStatus fields
 * carry state between these steps, and the order matters because each step reads what the previous
 * one set.
 */
using System;
using System.Text;
using System.Data;
using System.IO;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using DotNetNuke;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Security;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.FileSystem;
using DotNetNuke.Services.Localization;
using DotNetNuke.UI.Skins;
using Microsoft.ApplicationBlocks.Data;

using DotNetNuke.Services.Tokens;
using DotNetNuke.Framework;

using Tormelio.DNN.Modules.LiveTabs.Common;
using Tormelio.DNN.Modules.Licensing;
using Tormelio.DNN.Modules.LiveTabs.Licensing;

namespace Tormelio.DNN.Modules.LiveTabs
{
    /// <summary>
    /// Module View Class
    /// </summary>
    public class View : PortalModuleBase, IActionable
    {
        #region Private Vars

        /// <summary>
        /// Module settings and tab list loaded by Initialize; it stays null unless the license
        /// status is Licensed or Trial, which is why OnInit and Page_Load both test lStatus before
        /// touching it.
        /// </summary>
        private LiveTabs livetabs;
        /// <summary>
        /// Created in Initialize and used to compress every startup script this control registers.
        /// </summary>
        private ECMAScriptPacker packer;
        /// <summary>
        /// Set in ValidateApp; ModuleActions reads its LicenseInfo to build the support link when
        /// the status is Licensed.
        /// </summary>
        private LicenseManager lm;
        /// <summary>
        /// Set once in OnInit from ValidateApp. It gates rendering in OnInit, module injection in
        /// Page_Load and the host menu entries in ModuleActions; an exception during validation
        /// yields Error, so nothing is rendered.
        /// </summary>
        private LicenseManager.LicenseStatus lStatus;
        protected GridView GridView1;
        /// <summary>
        /// Folder under DesktopModules used to build the theme stylesheet, the skin script and the
        /// container paths.
        /// </summary>
        private string DesktopModuleFolderName = "LiveTabs";

        #endregion

        #region Private Methods

        /// <summary>
        /// Link JS and CSS. Also table track analytics code if its not registered.
        /// </summary>
        private void LinkJSCSS()
        {
            //Inject analytics code if not installed
            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mDNNAnalyticsCode"))
            {
                // The shared key mDNNAnalyticsCode keeps the tracking code to one copy per page
                // across module instances, and it is only emitted when click tracking is on and
                // code is configured.
                if (livetabs.TrackClicks && !String.IsNullOrEmpty(livetabs.TrackingCode))
                {
                    // The three-argument overload does not add script tags, so TrackingCode is
                    // written to the page exactly as stored and must carry its own tags.
                    this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mDNNAnalyticsCode", livetabs.TrackingCode);
                }
            }

            //Render jQuery library and jQuery UI
            bool RenderJquery = true;
            // Version string of the jQuery registered by the DNN framework, compared below to
            // decide whether the embedded copy is needed.
            string jqv = jQuery.Version;
            // Any failure here, such as a version string that is not numeric after removing dots,
            // is swallowed and leaves RenderJquery true, so the embedded jQuery is used.
            try
            {
                // When the framework loads jQuery from a hosted location, the page already has it
                // and the embedded copy is skipped.
                if (jQuery.UseHostedScript)
                {
                    RenderJquery = false;
                }
                else if (!(int.Parse(jqv.Replace(".", "")) < 142))
                {
                    // Reached when the version digits, read as one integer, are at least 142. For
                    // example, "1.4.2" gives 142 and "1.7.1" gives 171, so the framework's jQuery
                    // is requested. "1.3.2" gives 132, so the code falls through to the embedded
                    // copy.
                    jQuery.RequestRegistration();
                    RenderJquery = false;
                }
            }
            catch (Exception)
            {
            }

            // The embedded copy is served from the assembly's resources through a WebResource URL,
            // and the mJQueryCore key stops a second module instance from adding it again.
            if (RenderJquery)
            {
                if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryCore"))
                {
                    this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryCore", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.jquery.min.js") + "\" type=\"text/javascript\"></script>");
                }
            }

            //jQuery UI 1.8.20 predates jQuery 1.8: it calls jQuery.curCSS (dropped for jQuery.css) and outerWidth(undefined), which 1.8 takes as a setter
            this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryUICompat", "<script type=\"text/javascript\">jQuery.curCSS = jQuery.css; jQuery.each(['Width', 'Height'], function (i, d) { var f = jQuery.fn['outer' + d]; jQuery.fn['outer' + d] = function (m) { return f.apply(this, m === undefined ? [] : arguments); }; });</script>");

            //Render jQuery Core - Required
            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryUICore"))
            {
                // Client script blocks are emitted in registration order, so jQuery and the
                // compatibility shim above come first and UI core precedes the tabs, sortable and
                // effects plugins that depend on it.
                this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryUICore", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.core.min.js") + "\" type=\"text/javascript\"></script>");
            }

            //Render jQuery tabs sortable - Required if livetabs.Sortable is true
            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryUISortable"))
            {
                // Loaded only for sortable tabs; InitializeJS appends the matching sortable call
                // under the same condition.
                if (livetabs.Sortable)
                {
                    this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryUISortable", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.sortable.min.js") + "\" type=\"text/javascript\"></script>");
                }
            }

            //Render all effects if livetabs.FxCustom is true, else render the JS file for the core effects.
            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryEffectsAll") && livetabs.FxCustom)
            {
                // The all-effects file is used when FxCustom is set and it is not yet registered.
                // In every other case, including a second FxCustom instance after the first
                // registered it, the core effects file is registered once.
                this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryEffectsAll", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.effects.all.min.js") + "\" type=\"text/javascript\"></script>");
            }
            else
            {
                if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryEffectsCore"))
                {
                    this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryEffectsCore", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.effects.core.min.js") + "\" type=\"text/javascript\"></script>");
                }
            }

            //Render jQuery tabs - Required
            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryUITabs"))
            {
                // Always required, because the startup script from InitializeJS calls .tabs on the
                // module's wrapper div.
                this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryUITabs", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.ui.tabs.min.js") + "\" type=\"text/javascript\"></script>");
            }

            //Render jQuery tabs Cookie library - Required if livetabs.Persistence is true
            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryCookie"))
            {
                // The cookie plugin backs the cookie option that InitializeJS adds to the tabs
                // options only when Persistence is on.
                if (livetabs.Persistence)
                {
                    this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryCookie", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.cookie.min.js") + "\" type=\"text/javascript\"></script>");
                }
            }

            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("mJQueryScrollTo"))
            {
                // Always loaded because InitializeJS may call jQuery.scrollTo when a LiveTabId
                // query value targets this module.
                this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "mJQueryScrollTo", "<script src=\"" + this.Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.JS.scrollto.min.js") + "\" type=\"text/javascript\"></script>");
            }

            //Render CSS skin if there its isnt already registered
            if (!this.Page.ClientScript.IsClientScriptBlockRegistered("LiveTabsTheme" + livetabs.Theme.ToLower().Replace(" ", "") + livetabs.Skin.ToLower().Replace(" ", "")))
            {
                // The key joins theme and skin lowercased with spaces removed, so each theme/skin
                // pair is linked once per page. For example, Theme "Sky Blue" and Skin "Dark" give
                // LiveTabsThemeskybluedark. The theme may already have been replaced in Initialize
                // from the session or query string.
                this.Page.ClientScript.RegisterClientScriptBlock(typeof(string), "LiveTabsTheme" + livetabs.Theme.ToLower().Replace(" ", "") + livetabs.Skin.ToLower().Replace(" ", ""), "<link rel=\"stylesheet\" href=\"" + HttpUtility.HtmlAttributeEncode(this.Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/Themes/" + livetabs.Theme + "/" + livetabs.Skin + ".css")) + "\" type=\"text/css\" />");
            }
        }

        /// <summary>
        /// Inject modules into the panes
        /// </summary>
        /// <param name="PartialRender">True is partial is reload and False if full load</param>
        private void InjectModules(bool PartialRender)
        {
            Pane pane;
            ModuleInfo ModuleInfo;
            Control c;

            // Only visible tabs are walked, so modules in tabs hidden by locale or permission are
            // not injected.
            foreach (Tab t in livetabs.GetVisibleTabs())
            {
                foreach (iModule m in t.iModules)
                {
                    pane = null;
                    // A null result means the module could not be loaded, and that module is
                    // skipped.
                    ModuleInfo = GetModuleInfo(m.ModuleId, m.TabId);

                    if (ModuleInfo != null)
                    {
                        // OnInit calls this with true and Page_Load with false, so each module is
                        // injected in exactly one of the two passes depending on whether its
                        // control supports partial rendering.
                        if (ModuleInfo.ModuleControl.SupportsPartialRendering && PartialRender)
                        {
                            // The placeholder div LiveTabsiMod{ModuleId} comes from
                            // RenderTabContent via ParseControl. It is absent when its tab loads
                            // on demand or its tag is missing from wrapped content, and then the
                            // module is skipped.
                            c = this.FindControl("LiveTabsiMod" + m.ModuleId.ToString());
                            if (c != null)
                            {
                                // A div parsed with runat="server" becomes an HtmlGenericControl,
                                // which is an HtmlContainerControl, so the placeholder can back a
                                // DNN Pane.
                                pane = new Pane((HtmlContainerControl)c);
                            }
                        }
                        else if (!ModuleInfo.ModuleControl.SupportsPartialRendering && !PartialRender)
                        {
                            c = this.FindControl("LiveTabsiMod" + m.ModuleId.ToString());
                            if (c != null)
                            {
                                pane = new Pane((HtmlContainerControl)c);
                            }
                        }

                        // The Pane renders the module into the placeholder using the container
                        // path chosen in GetModuleInfo.
                        if (pane != null) { pane.InjectModule(ModuleInfo); }
                    }
                }
            }
        }

        /// <summary>
        /// DNN's init event
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // Base initialization runs first so module context such as ModuleId, PortalSettings
            // and UserInfo is ready for the license check.
            base.OnInit(e);

            // ValidateApp may add a license message to Controls before any tab markup, so that
            // message appears above the tabs.
            lStatus = ValidateApp();

            try
            {
                // Recorded for the support link built in ModuleActions; failures to read the
                // version are ignored.
                LicenseUI.ModuleRuntimeVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
            }
            catch (Exception)
            {
            }

            // Any other status (TrialExpired, Revoked, Error) leaves livetabs null and shows only
            // what ValidateApp added.
            if (lStatus == LicenseManager.LicenseStatus.Licensed || lStatus == LicenseManager.LicenseStatus.Trial)
            {
                // Must run first: it loads livetabs and packer and sets tab visibility, which
                // every later step reads.
                Initialize();

                //This function should be called after all modules have been loaded else it changes the module.DesktopModuleID, which is used to find the Physical Desktop Module path
                HideModules();

                //If module doesnt have tabs the visitor may see dont do any other logic
                if (livetabs.GetVisibleTabs().Count > 0)
                {
                    LinkJSCSS();
                    // Must run before Render: it clears LoadOnDemand on the tab that opens first,
                    // and Render then emits real content and module placeholders for that tab
                    // instead of the loading image.
                    InitializeJS();
                    Render();
                    // Render has already added the placeholders, so modules that support partial
                    // rendering can be injected during Init.
                    InjectModules(true);
                }
                else
                {
                    // Visitors see nothing when no tab is visible to them; only users who can edit
                    // the module get the configuration hint.
                    if (this.IsEditable)
                    {
                        Literal message = new Literal();
                        message.Text = "<span class=\"SubHead\">There are no tabs. Please configure module...</span>";
                        this.Controls.Add(message);
                    }
                }
            }
        }

        /// <summary>
        /// DNN's load event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Same gate as OnInit, since livetabs is only loaded for these statuses.
            if (lStatus == LicenseManager.LicenseStatus.Licensed || lStatus == LicenseManager.LicenseStatus.Trial)
            {
                // This counts all tabs, not only visible ones; with no visible tabs Render added
                // no placeholders, so every FindControl in InjectModules returns null.
                if (livetabs.Tabs.Count > 0)
                {
                    // Second pass for modules that do not support partial rendering.
                    InjectModules(false);
                }
            }
        }

        /// <summary>
        /// Get the control id that invoked the postback event
        /// </summary>
        /// <returns>The control Id as a string</returns>
        private string GetPostBackControlId()
        {
            // __doPostBack fills __EVENTTARGET. Load-on-demand tab links post back
            // "LiveTabsContent{ModuleId}{TabId}", and the value is null when the request was not
            // raised that way.
            return this.Page.Request.Params["__EVENTTARGET"];
        }

        /// <summary>
        /// Initialize the UI elements jQuery tabs and custom effects
        /// </summary>
        private void InitializeJS()
        {
            //Most JS properties should be set by default in the JS file.
            int SelectedTabId = -1;
            // Ends up holding the zero-based visible index passed to jQuery UI as the selected
            // tab, with -1 meaning no explicit choice. A cookie value that is not numeric or is
            // out of range, for example 5 with three visible tabs, is reset to -1.
            int CookieSelect = -1;

            //Check if ?LiveTabId={id} was passed. This will automate the opening of a tab
            if (Request.QueryString["LiveTabId"] != null && Request.QueryString["LiveTabId"].StartsWith(this.ModuleId.ToString()))
            {
                // The query value is the module id followed directly by the tab id. For example,
                // with module 412, LiveTabId=41257 yields tab 57; the remainder must be numeric
                // for int.Parse.
                SelectedTabId = int.Parse(Request.QueryString["LiveTabId"].Substring(this.ModuleId.ToString().Length));
            }
            else if (Request.Cookies["LiveTabsWrapper" + this.ModuleId.ToString()] != null && livetabs.Persistence)
            {
                //Check if a tab needs to be selected from Cookie
                if (!int.TryParse(Request.Cookies["LiveTabsWrapper" + this.ModuleId.ToString()].Value, out CookieSelect) || CookieSelect < 0 || CookieSelect >= livetabs.GetVisibleTabs().Count)
                    CookieSelect = -1;
            }

            //Check for postback
            string postbackcontrol = GetPostBackControlId();
            // A postback from a load-on-demand tab link wins over the query string and cookie. For
            // example, target "LiveTabsContent41257" on module 412 selects tab 57.
            if (!string.IsNullOrEmpty(postbackcontrol))
            {
                if (postbackcontrol.StartsWith("LiveTabsContent" + this.ModuleId.ToString()))
                    SelectedTabId = int.Parse(GetPostBackControlId().Replace("LiveTabsContent" + this.ModuleId.ToString(), ""));
            }

            //Set LoadOnDemand if tab is selected
            if (SelectedTabId != -1 && livetabs.GetTab(SelectedTabId) != null)
            {
                // The tab id is turned into its visible index for the selected option, and its
                // LoadOnDemand is cleared so Render emits its real content. Without a chosen tab,
                // the cookie's tab or else the first visible tab (OnInit guaranteed one) loads
                // eagerly instead.
                CookieSelect = livetabs.GetVisibleTabIndex(SelectedTabId);
                livetabs.GetTab(SelectedTabId).LoadOnDemand = false;
            }
            else if (CookieSelect != -1)
            {
                //Set LoadOnDemand if tab is selected via cookie
                livetabs.GetVisibleTabs()[CookieSelect].LoadOnDemand = false;

            }
            else
                livetabs.GetVisibleTabs()[0].LoadOnDemand = false;

            //Custom animation settings and initialization of the jQuery tabs plugin
            string script = "jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs(";
            // Options are appended with trailing commas that are trimmed later. With CookieSelect
            // 1 and only FxFade set, the result is "{selected:1,fx: { opacity: 'toggle'} }".
            script += "{";
            // Index 0 is a valid selection (the first tab), so the test is against -1 rather than
            // 0.
            if (CookieSelect > -1) //0 selects the first tab
                script += "selected:" + CookieSelect.ToString() + ",";
            // The cookie name matches the one read back at the top of this method, and path '/'
            // makes it visible to every page.
            if (livetabs.Persistence)
                script += " cookie: { name:'LiveTabsWrapper" + this.ModuleId.ToString() + "', expires: 30, path: '/' },";
            if (livetabs.SelectOnMouseover)
                script += " event:'mouseover',";
            // The fx object gets its own trailing comma removed before it is closed.
            if (livetabs.FxFade || livetabs.FxSlide)
            {
                script += "fx: { ";
                if (livetabs.FxSlide)
                    script += "height: 'toggle',";
                if (livetabs.FxFade)
                    script += "opacity: 'toggle',";

                script = script.TrimEnd(',');
                script += "} ";
            }

            // Removes the comma left by the last plain option when no fx object follows.
            script = script.TrimEnd(',');
            script += "}";
            // When no option was added, the text ends in "({}", and trimming the braces leaves "("
            // so the call becomes .tabs() with no argument.
            if (script.EndsWith("{}"))
                script = script.TrimEnd('{', '}');

            script += ")";
            // RotateTime is passed unchanged as the rotation interval to the tabs plugin.
            if (livetabs.Rotate)
                script += ".tabs('rotate', " + livetabs.RotateTime.ToString() + ")";
            // Chained last because .find switches the jQuery object to the nav list, so the header
            // items become horizontally sortable.
            if (livetabs.Sortable)
                script += ".find(\".ui-tabs-nav\").sortable({axis:'x'})";
            script += "; ";

            //Finally add the startup script
            this.Page.ClientScript.RegisterStartupScript(this.GetType(), "LiveTabsInit" + this.ModuleId.ToString(), packer.Pack(script), true);

            //Check if ?LiveTabId={id} was passed. This will automate the opening of a tab
            if (Request.QueryString["LiveTabId"] != null && Request.QueryString["LiveTabId"].StartsWith(this.ModuleId.ToString()))
            {
                // Scrolls the page to this module's wrapper over 3000 ms, stopping 150 px above
                // it. The key "LiveTabAnchor" is not per module, so only one instance per page
                // registers it.
                string script2 = "jQuery.scrollTo('#LiveTabsWrapper" + this.ModuleId.ToString() + "',3000, {offset: {top: -150}});";
                this.Page.ClientScript.RegisterStartupScript(this.GetType(), "LiveTabAnchor", packer.Pack(script2), true);
            }

            //Initialize if tracking is enabled
            if (livetabs.TrackClicks)
            {
                // LTGA{ModuleId}[i] holds the tracking label of the visible tab at index i,
                // matching the ui.index that the tabsshow event passes to the handler below.
                string TrackingCode = "var LTGA" + this.ModuleId.ToString() + " = new Array(); ";

                //Dynamically get each LiveTab labels to render the JS LTGA array
                for (int i = 0; i < livetabs.GetVisibleTabs().Count; i++)
                {
                    // Each label comes from TrackLabel with tab tokens applied; for example,
                    // "[LiveTabs:tabname]" becomes that tab's name.
                    TrackingCode += "LTGA" + this.ModuleId.ToString() + "[" + i + "] = \"" + RenderTokens(livetabs.TrackLabel, livetabs.GetVisibleTabs()[i]) + "\"; ";
                }

                //Hook tabsshow event to fire custom analytics event
                string TrackingEvent = " jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').bind('tabsshow', function(event, ui) { pageTracker._trackEvent('" + livetabs.TrackCategory + "', '" + RenderTokens(livetabs.TrackAction, null) + "', LTGA" + this.ModuleId.ToString() + "[ui.index]);  });";

                // The key is not per module, so only the first tracking instance on a page
                // registers its array and handler. The handler text is appended after packing and
                // is left uncompressed.
                if (!this.Page.ClientScript.IsStartupScriptRegistered("LiveTabsAnalytics"))
                    this.Page.ClientScript.RegisterStartupScript(this.GetType(), "LiveTabsAnalytics", packer.Pack(TrackingCode) + TrackingEvent, true);
            }
        }

        /// <summary>
        /// Initialize the control's objects
        /// </summary>
        private void Initialize()
        {
            //Get livetabs module object
            livetabs = LiveTabs.GetModule(ModuleId);

            //Initialize the ECMAScriptPacker
            packer = new ECMAScriptPacker(ECMAScriptPacker.PackerEncoding.Normal, true, true);

            //Themes - Get the javascript file from the Theme folder
            string skinfolder = Request.MapPath(this.Page.ResolveUrl("DesktopModules/" + DesktopModuleFolderName + "/Themes/" + livetabs.Theme + "/" + livetabs.Skin));

            //Inject skin startup script and logic
            if (System.IO.File.Exists(skinfolder + ".js"))
            {
                // A skin script file, when present, is token-replaced and registered per module.
                // The session and query-string theme overrides below are only consulted when no
                // such file exists for the configured theme and skin.
                string skinscript = null;
                using (StreamReader objStreamReader = System.IO.File.OpenText(skinfolder + ".js"))
                {
                    // The whole file is read into memory before packing.
                    skinscript = objStreamReader.ReadToEnd();
                }

                if (!String.IsNullOrEmpty(skinscript))
                    this.Page.ClientScript.RegisterStartupScript(this.GetType(), "LiveTabsSkinScript" + this.ModuleId.ToString(), packer.Pack(RenderTokens(skinscript, null)), true);
            }
            //Check for Theme changed via session variable
            else if (Session["LiveTabsTheme"] != null && IsThemeName(Session["LiveTabsTheme"].ToString()))
            {
                // The session override takes precedence over the query string. Skin is set to the
                // theme name, so the stylesheet becomes Themes/{name}/{name}.css; IsThemeName has
                // already rejected names that would leave the Themes folder or break HTML
                // attributes.
                livetabs.Theme = Session["LiveTabsTheme"].ToString();
                livetabs.Skin = livetabs.Theme;
            }
            else
                //Check for Theme changed via Query String
                if (Request.QueryString["Theme"] != null && IsThemeName(Request.QueryString["Theme"]))
                {
                    // Same override taken from ?Theme=, applied only when no session theme is set.
                    livetabs.Theme = Request.QueryString["Theme"];
                    livetabs.Skin = livetabs.Theme;
                }

            //set visibility by locale
            string culture = System.Threading.Thread.CurrentThread.CurrentCulture.ToString();

            foreach (Tab t in livetabs.Tabs)
            {
                // && binds tighter than ||, so a tab stays visible only when its locale is "all"
                // or equals the current culture, and "fall" always hides it. For example, under
                // fr-FR, "en-US" and "fall" are hidden while "all" and "fr-FR" stay.
                if (t.Locale != "all" && t.Locale != culture || t.Locale == "fall")
                    t.Visible = false;
            }

            //Reset tabs in case locales do not match selection
            if (livetabs.GetVisibleTabs().Count == 0)
            {
                // Fallback: if no tab survived the locale filter, tabs marked "fall" (compared
                // case-insensitively here) are shown again.
                foreach (Tab t in livetabs.Tabs.FindAll(delegate(Tab ft) { return ft.Locale.ToLower() == "fall"; }))
                {
                    t.Visible = true;
                }
            }

            //Do not render tab if no valid role to see the tab is found and hide the module being injected
            if (!this.UserInfo.IsInRole("Administrators"))
            {
                // Administrators see every tab regardless of per-tab permissions. Other users lose
                // any tab where HasPermission fails, even a fallback tab, so they can end up with
                // no visible tabs.
                foreach (Tab t in livetabs.Tabs)
                {
                    if (!t.HasPermission(this.PortalId, this.UserId))
                        t.Visible = false;
                }
            }
        }

        /// <summary>
        /// Check that a theme name is a single folder name inside the Themes folder
        /// </summary>
        /// <param name="theme">Theme name</param>
        /// <returns>True if the name is a plain folder name</returns>
        private bool IsThemeName(string theme)
        {
            // Null, empty and any name containing ".." are refused before the character checks.
            if (String.IsNullOrEmpty(theme) || theme.Contains(".."))
                return false;
            // The name ends up in a file path, a URL and a CSS class, so file-name-invalid
            // characters and HTML-significant characters are refused. For example, "Blue" passes
            // while "a<b" and "x/y" fail.
            return theme.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 && theme.IndexOfAny(new char[] { '<', '>', '"', '\'', '&', '/', '\\' }) < 0;
        }

        /// <summary>
        /// Render control
        /// </summary>
        private void Render()
        {
            //Intialize tabs
            Tab tab;

            //Replace all tokens
            foreach (Tab t in livetabs.GetVisibleTabs())
            {
                // Headers and content are rewritten in place on the tab objects, so later uses in
                // this method, such as link text, see the replaced values.
                tab = t;
                // HtmlDecode turns entity-encoded markup back into HTML before the tab tokens are
                // replaced.
                tab.TabHeader = RenderTokens(HttpUtility.HtmlDecode(tab.TabHeader), tab);
                // A load-on-demand tab gets only a loading image. Its real content is rendered on
                // the postback raised by its link, when InitializeJS clears the flag for that tab.
                if (tab.LoadOnDemand)
                    tab.Content = "<img src=\"" + this.Page.ResolveUrl("DesktopModules\\LiveTabs\\Resources\\Images\\LoadOnDemand.gif") + "\" />";
                else
                    tab.Content = RenderTokens(HttpUtility.HtmlDecode(tab.Content), tab);
            }

            //Set dimensions if not negative one, else let it stretch however wide the container is.
            string strWidth = "";
            string strHeight = "";
            string HideTabs = "";
            // -1 leaves the width to the container; any other value from 0 up becomes a pixel
            // width.
            if (livetabs.Width > -1)
                strWidth = "style=\"width:" + livetabs.Width.ToString() + "px\"";

            // The height style is placed either on the wrapper or on each content div, depending
            // on SkinInfo.HeightElement ("Parent" or "Content").
            if (livetabs.Height > -1)
                strHeight = "style=\"height:" + livetabs.Height.ToString() + "px; overflow:auto;\"";

            // With HideTabs alone the header list is always hidden. With HideSingleTab as well it
            // is hidden only when exactly one tab is visible; with three visible tabs it stays
            // shown.
            if (livetabs.HideTabs)
            {
                if (livetabs.HideSingleTab)
                {
                    if (livetabs.GetVisibleTabs().Count == 1)
                        HideTabs = "style=\"display:none;\"";
                }
                else
                    HideTabs = "style=\"display:none;\"";
            }

            //Render main wrapper div
            StringBuilder Template = new StringBuilder();
            // The class uses the same lowercased, space-free theme and skin as the stylesheet key,
            // for example "livetabsskybluedark".
            Template.Append("<div " + strWidth + " class=\"livetabs" + HttpUtility.HtmlAttributeEncode(livetabs.Theme.ToLower().Replace(" ", "") + livetabs.Skin.ToLower().Replace(" ", "")) + "\">\r\n");

            if (livetabs.SkinInfo.HeightElement == "Parent")
            {
                // LiveTabsWrapper{ModuleId} is the element targeted by the init, scroll and
                // tracking scripts, and the name of the persistence cookie.
                Template.Append("<div " + strHeight + " id=\"LiveTabsWrapper" + this.ModuleId.ToString() + "\">\r\n");
            }
            else
                Template.Append("<div id=\"LiveTabsWrapper" + this.ModuleId.ToString() + "\">\r\n");

            // Marker replaced below by the skin's template or by the default "[TABS][CONTENT]".
            Template.Append("[TEMPLATE]");

            Template.Append("</div>\r\n");
            Template.Append("</div>\r\n");

            string TabURL;

            //Render tabs
            StringBuilder Tabs = new StringBuilder();
            // HideTabs, when set, hides only this header list; the content panels are still
            // emitted.
            Tabs.Append("<ul id=\"LiveTabs" + this.ModuleId.ToString() + "\" " + HideTabs + ">\r\n");
            foreach (Tab t in livetabs.GetVisibleTabs())
            {
                // The header text wins over the tab name whenever the token-replaced header is
                // non-empty.
                tab = t;
                //Add default tab name in case of no title
                TabURL = tab.TabName;
                //Replace title with Tab title if exists
                if (!String.IsNullOrEmpty(tab.TabHeader))
                    TabURL = tab.TabHeader;

                // The link posts back LiveTabsContent{ModuleId}{TabId}, which InitializeJS parses
                // back into the selected tab id. The href points at the matching panel id so
                // jQuery UI can pair link and panel; the ids join module id and tab id with no
                // separator.
                if (tab.LoadOnDemand)
                    Tabs.Append("<li id=\"LiveTab" + this.ModuleId.ToString() + tab.TabId.ToString() + "\"><a onclick=\"javascript:__doPostBack('LiveTabsContent" + this.ModuleId.ToString() + tab.TabId.ToString() + "');\" href=\"#LiveTabsContent" + this.ModuleId.ToString() + tab.TabId.ToString() + "\">" + TabURL + "</a></li>\r\n");
                else
                    Tabs.Append("<li id=\"LiveTab" + this.ModuleId.ToString() + tab.TabId.ToString() + "\"><a href=\"#LiveTabsContent" + this.ModuleId.ToString() + tab.TabId.ToString() + "\">" + TabURL + "</a></li>\r\n");
            }

            Tabs.Append("</ul>\r\n");
            //Render tab body
            StringBuilder TabBody = new StringBuilder();
            foreach (Tab t in livetabs.GetVisibleTabs())
            {
                tab = t;
                // Only in "Content" mode does each panel carry the height style; in other modes
                // the panels get none.
                if (livetabs.SkinInfo.HeightElement == "Content")
                {
                    TabBody.Append("<div " + strHeight + " id=\"LiveTabsContent" + this.ModuleId.ToString() + tab.TabId.ToString() + "\" class=\"Normal\"> " + RenderTabContent(tab) + " </div>\r\n");
                }
                else
                { TabBody.Append("<div id=\"LiveTabsContent" + this.ModuleId.ToString() + tab.TabId.ToString() + "\" class=\"Normal\"> " + RenderTabContent(tab) + " </div>\r\n"); }
            }
            // A skin template with UseOptions can arrange the parts freely; for example,
            // "[CONTENT][TABS]" would place the panels above the header list.
            string template;

            //Render master template


            if (livetabs.SkinInfo.UseOptions == true)
                template = livetabs.SkinInfo.Template;
            else
                template = "[TABS][CONTENT]";

            // The chosen template replaces [TEMPLATE] first, and its [TABS] and [CONTENT] markers
            // are then replaced by the built markup.
            template = Template.ToString().Replace("[TEMPLATE]", template);
            template = template.Replace("[TABS]", Tabs.ToString());
            template = template.Replace("[CONTENT]", TabBody.ToString());

            // ParseControl turns the runat="server" placeholder divs into server controls that
            // InjectModules can find with FindControl.
            this.Controls.Add(ParseControl(template));
        }

        /// <summary>
        /// Wrap tab content html with iModule
        /// </summary>
        /// <param name="tab">The tab to render the inner iModules</param>
        /// <returns>Rendered html for the iModule wrapper</returns>
        private string RenderTabContent(Tab tab)
        {
            StringBuilder TabContent = new StringBuilder();
            // In wrap mode, modules appear only where the content holds their [TagName]. For
            // example, content "<p>Where</p>[Map]" with module 57 tagged Map becomes
            // "<p>Where</p>" followed by the LiveTabsiMod57 div. Modules without a tag, or whose
            // tag is absent, get no placeholder and are not injected.
            if (tab.WrapModules)
            {
                string FirstPass = tab.Content;

                //Replace each iModule tag with its placeholder
                foreach (iModule m in tab.iModules)
                {
                    if (!String.IsNullOrEmpty(m.TagName))
                        FirstPass = FirstPass.Replace("[" + m.TagName + "]", "<div id=\"LiveTabsiMod" + m.ModuleId + "\" runat=\"server\" />");
                }

                TabContent.Append(FirstPass);
            }
            else
            {
                if (!String.IsNullOrEmpty(tab.Content))
                {
                    TabContent.Append(tab.Content);

                    // Breakline separates the content from the modules, and each module from the
                    // next but not after the last. With three modules this gives content, break,
                    // m1, break, m2, break, m3.
                    if (tab.iModules.Count > 0 && !tab.LoadOnDemand)
                        TabContent.Append(tab.Breakline);
                }

                //Dynamically inject iModules into the tab - the JS takes care of inner styling
                if (!tab.LoadOnDemand)
                {
                    // Counts modules so that no Breakline follows the last placeholder.
                    int Increment = 0;
                    foreach (iModule m in tab.iModules)
                    {
                        TabContent.Append("<div id=\"LiveTabsiMod" + m.ModuleId + "\" runat=\"server\" />");
                        if (Increment < tab.iModules.Count - 1)
                            TabContent.Append(tab.Breakline);
                        Increment++;
                    }
                }
            }

            return TabContent.ToString();
        }

        /// <summary>
        /// Replace tokens
        /// </summary>
        /// <param name="data">Enter token to replace</param>
        /// <param name="tab">Use if adding tab tokens</param>
        /// <returns>Replaced tokens</returns>
        private string RenderTokens(string data, Tab tab)
        {
            // A null input skips all replacement and is returned as null.
            string TokenString = data;

            if (TokenString != null)
            {
                // Tab tokens are only replaced when a tab is given; calls without a tab, such as
                // for the skin script and TrackAction, get environment tokens only.
                if (tab != null)
                {
                    TokenString = TokenString.Replace("[LiveTabs:tabname]", tab.TabName);
                    TokenString = TokenString.Replace("[LiveTabs:tabid]", tab.TabId.ToString());
                    // tabnumber is one-based and tabindex zero-based; for the third visible tab
                    // these give 3 and 2.
                    TokenString = TokenString.Replace("[LiveTabs:tabnumber]", (livetabs.GetVisibleTabIndex(tab.TabId) + 1).ToString());
                    TokenString = TokenString.Replace("[LiveTabs:tabcount]", livetabs.GetVisibleTabs().Count.ToString());
                    TokenString = TokenString.Replace("[LiveTabs:tabindex]", livetabs.GetVisibleTabIndex(tab.TabId).ToString());

                    // On a tab that has a later visible tab, the next tokens select index + 1. On
                    // the last tab, the plain forms become "return false;" and an empty link,
                    // while the repeat forms wrap to index 0 with the first tab's name. For
                    // example, with three tabs, tab index 2's nexttablinkrepeat selects tab 0.
                    if (livetabs.GetVisibleTabs().Count > livetabs.GetVisibleTabIndex(tab.TabId) + 1)
                    {
                        TokenString = TokenString.Replace("[LiveTabs:nexttabscript]", "jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) + 1).ToString() + "); return false;");
                        TokenString = TokenString.Replace("[LiveTabs:nexttabscriptrepeat]", "jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) + 1).ToString() + "); return false;");
                        TokenString = TokenString.Replace("[LiveTabs:nexttablink]", "<a href=\"#\" onclick=\"jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) + 1).ToString() + "); return false;\">" + livetabs.GetVisibleTabs()[livetabs.GetVisibleTabIndex(tab.TabId) + 1].TabName + "</a>");
                        TokenString = TokenString.Replace("[LiveTabs:nexttablinkrepeat]", "<a href=\"#\" onclick=\"jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) + 1).ToString() + "); return false;\">" + livetabs.GetVisibleTabs()[livetabs.GetVisibleTabIndex(tab.TabId) + 1].TabName + "</a>");
                    }
                    else
                    {
                        TokenString = TokenString.Replace("[LiveTabs:nexttabscript]", "return false;").Replace("[LiveTabs:nexttablink]", "");
                        TokenString = TokenString.Replace("[LiveTabs:nexttabscriptrepeat]", "jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select',0); return false;");
                        TokenString = TokenString.Replace("[LiveTabs:nexttablinkrepeat]", "<a href=\"#\" onclick=\"jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select',0); return false;\">" + livetabs.GetVisibleTabs()[0].TabName + "</a>");
                    }

                    // The previous tokens mirror the next ones. On the first tab, the plain forms
                    // become empty or "return false;" and the repeat forms wrap to the last tab,
                    // index Count - 1; with three tabs that is index 2.
                    if ((livetabs.GetVisibleTabIndex(tab.TabId) - 1) >= 0)
                    {
                        TokenString = TokenString.Replace("[LiveTabs:prevtablink]", "<a href=\"#\" onclick=\"jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) - 1).ToString() + "); return false;\">" + livetabs.GetVisibleTabs()[livetabs.GetVisibleTabIndex(tab.TabId) - 1].TabName + "</a>");
                        TokenString = TokenString.Replace("[LiveTabs:prevtablinkrepeat]", "<a href=\"#\" onclick=\"jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) - 1).ToString() + "); return false;\">" + livetabs.GetVisibleTabs()[livetabs.GetVisibleTabIndex(tab.TabId) - 1].TabName + "</a>");
                        TokenString = TokenString.Replace("[LiveTabs:prevtabscript]", "jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) - 1).ToString() + "); return false;");
                        TokenString = TokenString.Replace("[LiveTabs:prevtabscriptrepeat]", "jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabIndex(tab.TabId) - 1).ToString() + "); return false;");
                    }
                    else
                    {
                        TokenString = TokenString.Replace("[LiveTabs:prevtablink]", "").Replace("[LiveTabs:prevtabscript]", "return false;");
                        TokenString = TokenString.Replace("[LiveTabs:prevtablinkrepeat]", "<a href=\"#\" onclick=\"jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabs().Count - 1).ToString() + "); return false;\">" + livetabs.GetVisibleTabs()[livetabs.GetVisibleTabs().Count - 1].TabName + "</a>");
                        TokenString = TokenString.Replace("[LiveTabs:prevtabscriptrepeat]", "jQuery('#LiveTabsWrapper" + this.ModuleId.ToString() + "').tabs('select'," + (livetabs.GetVisibleTabs().Count - 1).ToString() + "); return false;");
                    }
                }

                //Use token replace library for new tokens and env tokens
                TokenString = new TokenReplace(Scope.DefaultSettings, System.Threading.Thread.CurrentThread.CurrentCulture.ToString(), PortalSettings, this.UserInfo, this.ModuleId).ReplaceEnvironmentTokens(TokenString);
            }

            // After the tab tokens, DNN's TokenReplace fills environment tokens for the current
            // culture, portal, user and module.
            return TokenString;
        }

        /// <summary>
        /// Hide modules in master page pane
        /// </summary>
        private void HideModules()
        {
            // Every module in every tab, including hidden tabs, is flagged IsDeleted in the
            // current page's module list so the page does not also render it in its own pane.
            // GetModuleInfo works on a clone obtained from ModuleController for injection.
            foreach (Tab t in livetabs.Tabs)
            {
                foreach (iModule m in t.iModules)
                {
                    foreach (ModuleInfo info in PortalSettings.ActiveTab.Modules)
                    {
                        if (m.ModuleId == info.ModuleID)
                            info.IsDeleted = true;

                    }
                }
            }
        }

        /// <summary>
        /// Return process Module object
        /// </summary>
        /// <param name="modId">Module Id</param>
        /// <param name="tabId">Tab Id</param>
        /// <returns></returns>
        private ModuleInfo GetModuleInfo(int modId, int tabId)
        {
            ModuleInfo info;
            try
            {
                // Any failure in the lookup or the clone, such as a module that does not exist,
                // yields null, and InjectModules skips that module.
                info = new ModuleController().GetModule(modId, tabId).Clone();
            }
            catch
            {
                return null;
            }

            // Null start and end dates are widened to the full DateTime range, so a module without
            // a schedule counts as always active.
            if (Null.IsNull(info.StartDate))
                info.StartDate = DateTime.MinValue;

            if (Null.IsNull(info.EndDate))
                info.EndDate = DateTime.MaxValue;

            // A module that belongs to another page gets the NoContainerNoMenu container, while a
            // module on the current page gets NoContainer.
            if (info.TabID != TabId)
                info.ContainerSrc = this.Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/Resources/Containers/NoContainerNoMenu.ascx");
            else if (info.TabID == TabId)
                info.ContainerSrc = this.Page.ResolveUrl("desktopmodules/" + DesktopModuleFolderName + "/Resources/Containers/NoContainer.ascx"); ;

            // Falls back to the page's own container if the resolved path is empty.
            if (info.ContainerSrc == "")
                info.ContainerSrc = PortalSettings.ActiveTab.ContainerSrc;

            // DNN expects the container source in its formatted form, and the container path is
            // derived from that result.
            info.ContainerSrc = SkinController.FormatSkinSrc(info.ContainerSrc, PortalSettings);
            info.ContainerPath = SkinController.FormatSkinPath(info.ContainerSrc);

            return info;
        }

        /// <summary>
        /// Validate license
        /// </summary>
        /// <returns>License status</returns>
        private LicenseManager.LicenseStatus ValidateApp()
        {
            try
            {
                // The configured license file location is mapped to a physical path for the
                // LicenseManager.
                string LicensePath = Request.MapPath(Page.ResolveUrl(LicenseUI.LicenseFilePath));
                //Initialize License validator
                lm = new LicenseManager(LicenseUI.Edition,
                                        PortalSettings.HostSettings["GUID"].ToString(),
                                        PortalSettings.GUID.ToString(),
                                        PortalAlias.HTTPAlias,
                                        LicenseUI.AppID,
                                        LicensePath,
                                        LicenseUI.TrialDays,
                                        LicenseUI.ValidateDays);

                // The status is bound to the host GUID, portal GUID, portal alias and application
                // id passed above.
                LicenseManager.LicenseStatus status = lm.GetStatus();

                // Messages are added to Controls here, before any tab markup. TrialExpired shows a
                // message to everyone, with an activation link for superusers. Revoked shows a
                // message to everyone. Trial shows remaining days only to superusers while
                // rendering continues, and other statuses add nothing.
                switch (status)
                {
                    case LicenseManager.LicenseStatus.TrialExpired:
                        Literal m = new Literal();
                        m.Text = "<span class=\"SubHead\">" + LicenseUI.ModuleName + " Trial Expired! <br />  Visit <a href=\"" + LicenseUI.PurchaseURL + "?addcart=" + LicenseUI.AppID + "\">Tormelio.example</a> to purchase a license.</span>";
                        if (this.UserInfo.IsSuperUser)
                        {
                            m.Text = "<span class=\"SubHead\">" + LicenseUI.ModuleName + " Trial Expired! <br />  Visit <a href=\"" + LicenseUI.PurchaseURL + "?addcart=" + LicenseUI.AppID + "\">Tormelio.example</a> to purchase a license.</span> <br /> <br /> <a class=\"NormalRed\" href=\"" + EditUrl("License") + "\">Activate License</a>";
                        }
                        this.Controls.Add(m);
                        break;
                    case LicenseManager.LicenseStatus.Revoked:
                        Literal n = new Literal();
                        n.Text = "<span class=\"SubHead\">" + LicenseUI.ModuleName + " License Revoked! <br />  Visit <a href=\"" + LicenseUI.ActivationHelpURL + "\">Tormelio.example</a> and contact us for more information.</span>";
                        this.Controls.Add(n);
                        break;
                    case LicenseManager.LicenseStatus.Trial:
                        if (this.UserInfo.IsSuperUser)
                        {
                            Literal l = new Literal();
                            l.Text = "<span class=\"SubHead\">Status: Trial - " + lm.TrialDaysRemaining.ToString() + " Days Remaining</span> <a class=\"NormalRed\" href=\"" + EditUrl("License") + "\"> <span class=\"NormalRed\"> (Activate License) </span> </a><br />";
                            this.Controls.Add(l);
                        }
                        break;
                    default:
                        break;
                }

                return status;

            }
            catch (Exception ex)
            {
                // Errors are reported through DNN's module load exception handling, and the Error
                // status stops OnInit from rendering tabs.
                DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException((DotNetNuke.Entities.Modules.PortalModuleBase)this, ex);
                return LicenseManager.LicenseStatus.Error;
            }
        }

        #endregion

        #region DNN Methods

        /// <summary>
        /// Module Actions
        /// </summary>
        public ModuleActionCollection ModuleActions
        {
            get
            {
                // The menu icon is served from the assembly's embedded resources.
                string ModulePath = Page.ClientScript.GetWebResourceUrl(typeof(LiveTabs), "Tormelio.DNN.Modules.LiveTabs.Resources.Images.TormelioLogo.gif");
                
                //Check if dnn 5. dnn 4 will use logink.gig prop
                if (!(PortalSettings.Version.TrimStart(new char[] { '0' }).StartsWith("5")))
                {
                    // The version is checked after stripping leading zeros. For example,
                    // "05.06.00" becomes "5.06.00" and keeps the icon, while "04.09.05" becomes
                    // "4.09.05" and the icon is cleared.
                    ModulePath = "";
                }
                ModuleActionCollection Actions = new ModuleActionCollection();

                // The Options and Manage Tabs entries require Edit access and open the Options
                // control and the default edit control.
                Actions.Add(GetNextActionID(), Localization.GetString("ActionMenuOptions", this.LocalResourceFile), "AddContent.Action", "", ModulePath, EditUrl("Options"), false, SecurityAccessLevel.Edit, true, false);
                Actions.Add(GetNextActionID(), Localization.GetString("ActionMenuManageTabs", this.LocalResourceFile), "AddContent.Action", "", ModulePath, EditUrl(), false, SecurityAccessLevel.Edit, true, false);

                #region Host Settings

                // Superusers get a host submenu whose items depend on lStatus: License Manager for
                // trial or expired trial, a support link when licensed, and nothing else for
                // Revoked or Error.
                if (UserInfo.IsSuperUser)
                {
                    ModuleAction HostActions = Actions.Add(GetNextActionID(), "Tormelio.example", ModuleActionType.EditContent, "", ModulePath, "http://dnn.tormelio.example", false, SecurityAccessLevel.Host, true, false);

                    if (lStatus == LicenseManager.LicenseStatus.Trial || lStatus == LicenseManager.LicenseStatus.TrialExpired)
                    {
                        HostActions.Actions.Add(GetNextActionID(), "License Manager", ModuleActionType.EditContent, "", ModulePath, EditUrl("License"), false, SecurityAccessLevel.Host, true, false);
                    }
                    else if (lStatus == LicenseManager.LicenseStatus.Licensed)
                    {
                        // lm is set here because the Licensed status came from lm.GetStatus. The
                        // link carries the serial key, application id, DNN version and the runtime
                        // version recorded in OnInit.
                        HostActions.Actions.Add(GetNextActionID(), Localization.GetString("GetSupport", this.LocalResourceFile), ModuleActionType.OnlineHelp, "", ModulePath, "http://dnn.tormelio.example/PremiumSupport.aspx?skey=" + lm.LicenseInfo.SerialKey + "&AppID=" + lm.LicenseInfo.AppID + "&DNNver=" + PortalSettings.Version + "&MRTVer=" + LicenseUI.ModuleRuntimeVersion, false, SecurityAccessLevel.Host, true, true);
                    }
                }

                #endregion

                // The collection is rebuilt on every read of this property.
                return Actions;
            }
        }

        #endregion
    }
}
