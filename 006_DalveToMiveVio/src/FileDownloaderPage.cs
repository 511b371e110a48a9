/*
 * A plain ASP.NET Page, rather than a module control, that shows a localized download message and
 * a close link and styles itself like the surrounding portal. Everything it knows about that
 * context (tab, portal, module control path, resource file, locale) comes from query-string
 * parameters. Each parameter is parsed lazily by a property and cached in a backing field.
 * Page_Load first builds the stylesheet links in ManageStyleSheets, then switches the thread
 * culture and fills the labels. Whether each skin or module stylesheet exists is remembered in
 * DotNetNuke's shared "CSS" cache, so later requests skip those disk checks.
 */
namespace DalveTo.MiveVio
{
	using System;
	using System.IO;
    using System.Collections;
	using System.Data;
	using System.Web;
    using System.Globalization;
	using System.Web.UI;
	using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
	using Microsoft.ApplicationBlocks.Data;
	using DotNetNuke.Services.Exceptions;
	using DotNetNuke.Services.Localization;
	using System.Threading;
	using DotNetNuke.Entities.Portals;
	using DotNetNuke.Common;
	using DotNetNuke.Common.Utilities;

	/// <summary>
	/// Summary description for Download.
	/// </summary>
	public class FileDownloaderPage : Page
	{
        #region Controls declaration
        protected Label lblTitleDownload;
        protected Label lblDownload;
        protected PlaceHolder CSS;
        protected HyperLink lnkClose;
        #endregion

        #region Properties

        public int TabID
        {
            get
            {
                // The query string is parsed only while the cache still holds -1 and the key is
                // present. A value such as "abc" makes Int32.Parse throw, the catch stores -1, and
                // the next read tries again. A missing key also yields -1.
                if (_iTabID == -1 && this.Page.Request.QueryString["xstid"] != null)
                {
                    try
                    {
                        _iTabID = Int32.Parse(this.Page.Request.QueryString["xstid"]);
                    }
                    catch
                    {
                        _iTabID = -1;
                    }
                }
                return _iTabID;
            }
        }

        public int PortalID
        {
            get
            {
                // Uses the same lazy parse as TabID. A missing or non-numeric xspid yields -1,
                // which ManageStyleSheets then puts into the PortalAliasInfo.
                if (_iPortalID == -1 && this.Page.Request.QueryString["xspid"] != null)
                {
                    try
                    {
                        _iPortalID = Int32.Parse(this.Page.Request.QueryString["xspid"]);
                    }
                    catch
                    {
                        _iPortalID = -1;
                    }
                }
                return _iPortalID;
            }
        }

        public string ModuleControlSrc
        {
            get
            {
                // An empty string means both unread and absent, so with no xsmcs key every access
                // checks the query string again. ManageStyleSheets cuts this value at its last
                // '/'.
                if (_sModuleControlSrc == "" && this.Page.Request.QueryString["xsmcs"] != null)
                {
                    try
                    {
                        _sModuleControlSrc = Server.UrlDecode(this.Page.Request.QueryString["xsmcs"]);
                    }
                    catch
                    {
                        _sModuleControlSrc = "";
                    }
                }
                return _sModuleControlSrc;
            }
        }
        public string LocalResourceFile
        {
            get
            {
                if (_sLocalResourceFile == "" && this.Page.Request.QueryString["xslrf"] != null)
                {
                    try
                    {
                        _sLocalResourceFile = Server.UrlDecode(this.Page.Request.QueryString["xslrf"]);
                    }
                    catch
                    {
                        _sLocalResourceFile = "";
                    }
                }
                return _sLocalResourceFile;
            }
        }
        public string Locale
        {
            get
            {
                // The decoded value goes straight to new CultureInfo in Page_Load. A culture name
                // the framework rejects throws there and is reported through
                // ProcessModuleLoadException.
                if (_sLocale == "" && this.Page.Request.QueryString["xscl"] != null)
                {
                    try
                    {
                        _sLocale = Server.UrlDecode(this.Page.Request.QueryString["xscl"]);
                    }
                    catch
                    {
                        _sLocale = "";
                    }
                }
                return _sLocale;
            }
        }
        #endregion
        
        /// <summary>
        /// -1 marks an id as not yet parsed or invalid, and the string fields use "" the same way.
        /// </summary>
        int _iTabID = -1;
        int _iPortalID = -1;
        string _sModuleControlSrc = "";
        string _sLocalResourceFile = "";
        string _sLocale = "";

        #region Event handlers

        /// <summary>
        /// Wires Page_Load during Init, before the Load event fires.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        ///<summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        ///</summary
        private void InitializeComponent()
        {
            this.Load += new EventHandler(Page_Load);
        }

        private void Page_Load(Object sender, EventArgs e)
        {
            try
            {
                // Stylesheets are added before the culture switch. If either step throws, for
                // example on a bad locale or module path, control jumps to the catch and the
                // labels are left unset.
                ManageStyleSheets();
                Thread.CurrentThread.CurrentCulture = new CultureInfo(this.Locale);
                this.lblDownload.Text = Localization.GetString("lblDownload", this.LocalResourceFile);
                this.lnkClose.Text = Localization.GetString("lnkClose", this.LocalResourceFile);
                // The onclick closes the window only when it has an opener. A NavigateUrl of
                // javascript:void(0) keeps the link from navigating in either case.
                this.lnkClose.Attributes.Add("onclick", "if (window.opener != null){window.close();}");
                lnkClose.NavigateUrl = "javascript:void(0);";
                this.lblTitleDownload.Text = Localization.GetString("lblDownloadTitle", this.LocalResourceFile);
            }
            catch (Exception exc)
            {
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }
        #endregion

        #region helper functions
        /// <summary>
        /// Initialize the User Interface
        /// </summary>
        private void SetupUI()
        {
            ManageStyleSheets();
        }
        /// <summary>
        /// We must add stylesheets manually, since no DNN do that for us 
        /// </summary>
        private void ManageStyleSheets()
        {
            // A PortalAliasInfo with only the portal id set is used to build PortalSettings for
            // the requested tab. That object supplies the ActiveTab skin paths and the
            // HomeDirectory used below.
            PortalAliasInfo objPortalAlias = new PortalAliasInfo();
            objPortalAlias.PortalID = this.PortalID;
            PortalSettings objPortalSettings = new PortalSettings(this.TabID, objPortalAlias);
            System.Web.UI.Control objCSS = this.FindControl("CSS");

            HtmlGenericControl objLink;
            string sLinkId;
            // The cached hashtable maps a control id derived from a path to a stylesheet URL, or
            // to "" when the file was not found. Entries are added lazily and shared across
            // requests.
            Hashtable arrCSS = (Hashtable)DataCache.GetCache("CSS");
            if (arrCSS == null)
            {
                arrCSS = new Hashtable();
            }
            // If the page markup has no control named CSS, no links are added at all.
            if (objCSS != null)
            {
                //add the referencee to the Host style sheet
                sLinkId = Globals.CreateValidID(Globals.HostPath);
                objLink = new HtmlGenericControl("LINK");
                objLink.ID = sLinkId;
                objLink.Attributes["rel"] = "stylesheet";
                objLink.Attributes["type"] = "text/css";
                // The host and portal stylesheets are always linked, without a file-existence
                // check or a cache lookup.
                objLink.Attributes["href"] = Globals.HostPath + "default.css";
                objCSS.Controls.Add(objLink);
                //add the reference to the skin style sheet
                sLinkId = Globals.CreateValidID(objPortalSettings.ActiveTab.SkinPath);
                // The disk is checked only on a cache miss. Later requests reuse the stored
                // answer, so a skin.css added afterwards is not picked up until the cache entry
                // goes away.
                if (!arrCSS.ContainsKey(sLinkId))
                {
                    if (System.IO.File.Exists(Server.MapPath(objPortalSettings.ActiveTab.SkinPath) + "skin.css"))
                    {
                        arrCSS[sLinkId] = objPortalSettings.ActiveTab.SkinPath + "skin.css";
                    }
                    else
                    {
                        arrCSS[sLinkId] = "";
                    }
                    // With caching turned off, the hashtable is still filled for this request but
                    // is not stored, so every request repeats the File.Exists checks.
                    if (Globals.PerformanceSetting != Globals.PerformanceSettings.NoCaching)
                    {
                        DataCache.SetCache("CSS", arrCSS);
                    }
                }
                if (arrCSS[sLinkId].ToString() != "")
                {
                    objLink = new HtmlGenericControl("LINK");
                    objLink.ID = sLinkId;
                    objLink.Attributes["rel"] = "stylesheet";
                    objLink.Attributes["type"] = "text/css";
                    objLink.Attributes["href"] = arrCSS[sLinkId].ToString();
                    objCSS.Controls.Add(objLink);
                }
                //add the style sheet of the skin file itself
                sLinkId = Globals.CreateValidID(objPortalSettings.ActiveTab.SkinSrc.Replace(".ascx", ".css"));
                // The skin file's own stylesheet is expected next to it, with .ascx swapped for
                // .css: for example, Skins/Blue/Home.ascx becomes Skins/Blue/Home.css.
                if (!arrCSS.ContainsKey(sLinkId))
                {
                    if (System.IO.File.Exists(Server.MapPath(objPortalSettings.ActiveTab.SkinSrc.Replace(".ascx", ".css"))))
                    {
                        arrCSS[sLinkId] = objPortalSettings.ActiveTab.SkinSrc.Replace(".ascx", ".css");
                    }
                    else
                    {
                        arrCSS[sLinkId] = "";
                    }
                    if (Globals.PerformanceSetting != Globals.PerformanceSettings.NoCaching)
                    {
                        DataCache.SetCache("CSS", arrCSS);
                    }
                }
                if (arrCSS[sLinkId].ToString() != "")
                {
                    objLink = new HtmlGenericControl("LINK");
                    objLink.ID = sLinkId;
                    objLink.Attributes["rel"] = "stylesheet";
                    objLink.Attributes["type"] = "text/css";
                    objLink.Attributes["href"] = arrCSS[sLinkId].ToString();
                    objCSS.Controls.Add(objLink);
                }
                //add the Portal style sheet
                sLinkId = Globals.CreateValidID(objPortalSettings.HomeDirectory);
                objLink = new HtmlGenericControl("LINK");
                objLink.ID = sLinkId;
                objLink.Attributes["rel"] = "stylesheet";
                objLink.Attributes["type"] = "text/css";
                objLink.Attributes["href"] = objPortalSettings.HomeDirectory + "portal.css";
                objCSS.Controls.Add(objLink);

                //add the module style sheet in front of all the others
                sLinkId = Globals.CreateValidID(ModuleControlSrc.Substring(0, ModuleControlSrc.LastIndexOf("/")));
                // The cache key uses the module folder without its final slash, while the file
                // check keeps the slash and appends module.css. For example, "DesktopModules/Lib/"
                // gives the key from "DesktopModules/Lib" and checks
                // "DesktopModules/Lib/module.css". The value must contain '/', or Substring
                // throws.
                if (!arrCSS.ContainsKey(sLinkId))
                {
                    if (System.IO.File.Exists(Server.MapPath(ModuleControlSrc.Substring(0, ModuleControlSrc.LastIndexOf("/") + 1)) + "module.css"))
                    {
                        arrCSS[sLinkId] = ModuleControlSrc.Substring(0, ModuleControlSrc.LastIndexOf("/") + 1) + "module.css";
                    }
                    else
                    {
                        arrCSS[sLinkId] = "";
                    }
                    if (Globals.PerformanceSetting != Globals.PerformanceSettings.NoCaching)
                    {
                        DataCache.SetCache("CSS", arrCSS);
                    }
                }
                // The FindControl check keeps a second link with the same id from being added.
                // AddAt(0) puts the module stylesheet ahead of the host, skin and portal links
                // already in the placeholder.
                if (arrCSS[sLinkId].ToString() != "" && objCSS != null && objCSS.FindControl(sLinkId) == null)
                {
                    objLink = new HtmlGenericControl("LINK");
                    objLink.ID = sLinkId;
                    objLink.Attributes["rel"] = "stylesheet";
                    objLink.Attributes["type"] = "text/css";
                    objLink.Attributes["href"] = arrCSS[sLinkId].ToString();
                    objCSS.Controls.AddAt(0, objLink);
                }
            }
        }
        #endregion

	}
}
