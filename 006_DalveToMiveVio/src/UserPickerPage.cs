/*
 * Serves a standalone page that takes its context from the query string. It links the host, skin,
 * portal and module stylesheets into a placeholder, switches the request thread to a requested
 * culture and fills in the text of a close link. The public properties read and cache tabid,
 * xspid, xsmcs, xslrf and xsl on first use. ManageStyleSheets uses the tab, portal and module
 * control path to decide which links to add, and SetupUI then applies the locale and the resource
 * file. Page_Load runs SetupUI when the page loads and hands any exception to the DotNetNuke
 * module-load exception handler.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Reflection;
using System.Security;
using System.Collections;
using System.IO;
using DotNetNuke;
using DotNetNuke.Common.Utilities;
using System.Threading;
using System.Globalization;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Services.FileSystem;
using DotNetNuke.Services.Localization;

namespace DalveTo.MiveVio
{
	public class UserPickerPage : System.Web.UI.Page
	{
		#region Local Variables

		/// <summary>
		/// -1 and the empty string mean "not read yet"; the properties below fill these fields from
		/// the query string the first time they are read.
		/// </summary>
		private int _iTabID = -1;
		private int _iPortalID = -1;
		private string _sModuleControlSrc = "";
		private string _sLocalResourceFile = "";
		private string _sLocale = "";

		#endregion

		#region Protected Variables

		protected System.Web.UI.WebControls.PlaceHolder CSS;
		protected System.Web.UI.WebControls.HyperLink lnkClose;

		#endregion

		#region Public Properties

		public int TabID
		{
			get
			{
				// A missing or non-numeric tabid leaves the field at -1, so every later read
				// checks the query string again and TabID keeps returning -1.
				if (_iTabID == -1)
				{
					if (this.Page.Request.QueryString["tabid"] != null)
					{
						try
						{
							_iTabID = Int32.Parse(this.Page.Request.QueryString["tabid"]);
						}
						catch
						{
							_iTabID = -1;
						}
					}
				}
				return _iTabID;
			}
		}
		public int PortalID
		{
			get
			{
				if (_iPortalID == -1)
				{
					if (this.Page.Request.QueryString["xspid"] != null)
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
				}
				return _iPortalID;
			}
		}
		public string ModuleControlSrc
		{
			get
			{
				if (_sModuleControlSrc == "")
				{
					if (this.Page.Request.QueryString["xsmcs"] != null)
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
				}
				return _sModuleControlSrc;
			}
		}
		public string LocalResourceFile
		{
			get
			{
				if (_sLocalResourceFile == "")
				{
					if (this.Page.Request.QueryString["xslrf"] != null)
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
				}
				return _sLocalResourceFile;
			}
		}
		public string Locale
		{
			get
			{
				if (_sLocale == "")
				{
					if (this.Page.Request.QueryString["xsl"] != null)
					{
						try
						{
							_sLocale = Server.UrlDecode(this.Page.Request.QueryString["xsl"]);
						}
						catch
						{
							_sLocale = "";
						}
					}
				}
				return _sLocale;
			}
		}
		
		#endregion

		#region Event Handlers

		override protected void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		private void Page_Load(System.Object sender, System.EventArgs e)
		{
			try 
			{
				SetupUI();
			} 
			catch (Exception exc) 
			{
				//Module failed to load
				DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException((System.Web.UI.Control)this, exc);
			}
        }

		#endregion

		#region Private Helpers

		/// <summary>
		/// ManageStyleSheets runs first, and the culture is set from Locale before the close link
		/// text is looked up. An empty Locale yields the invariant culture. A name that is not a
		/// valid culture throws, and Page_Load passes that exception to the handler, so lnkClose
		/// keeps its markup text.
		/// </summary>
		private void SetupUI()
		{
			ManageStyleSheets();
			System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(this.Locale);	// Set the user Locale
			lnkClose.Text = Localization.GetString("lnkClose", this.LocalResourceFile);
		}
		private void ManageStyleSheets()
		{
			// PortalSettings is built from TabID and an alias that carries only the portal id; its
			// ActiveTab skin paths and its HomeDirectory choose the stylesheets below.
			DotNetNuke.Entities.Portals.PortalAliasInfo oPortalAlias = new DotNetNuke.Entities.Portals.PortalAliasInfo();
			oPortalAlias.PortalID = this.PortalID;
			DotNetNuke.Entities.Portals.PortalSettings oPortalSettings = new DotNetNuke.Entities.Portals.PortalSettings(this.TabID, oPortalAlias);

			//*******************************************
			// Stylesheet Allocations
			//*******************************************
			System.Web.UI.Control ctlCSS = this.FindControl("CSS");
			System.Web.UI.HtmlControls.HtmlGenericControl oLink;
			string sID;

			// The cached "CSS" table maps a control id made from a folder or file path to the
			// stylesheet href found there, or to an empty string when the file was checked and
			// found absent. This means File.Exists runs once per path while the cache holds. The
			// table is stored back only when caching is enabled.
			Hashtable htSheets = (Hashtable)DataCache.GetCache("CSS");
			if (htSheets == null)
			{
				htSheets = new Hashtable();
			}

			// Links are added in this order: host default.css, the skin folder's skin.css, the css
			// file named after the skin control, portal.css, and finally module.css, which goes in
			// at position 0 so that every other sheet can override it.
			if (ctlCSS != null)
			{
				sID = DotNetNuke.Common.Globals.CreateValidID(DotNetNuke.Common.Globals.HostPath);
				oLink = new System.Web.UI.HtmlControls.HtmlGenericControl("LINK");
				oLink.ID = sID;
				oLink.Attributes["rel"] = "stylesheet";
				oLink.Attributes["type"] = "text/css";
				oLink.Attributes["href"] = DotNetNuke.Common.Globals.HostPath + "default.css";
				ctlCSS.Controls.Add(oLink);

				sID = DotNetNuke.Common.Globals.CreateValidID(oPortalSettings.ActiveTab.SkinPath);
				if (htSheets.ContainsKey(sID) == false)
				{   // is this Cached?
					if (File.Exists(Server.MapPath(oPortalSettings.ActiveTab.SkinPath) + "skin.css"))
					{
						htSheets[sID] = oPortalSettings.ActiveTab.SkinPath + "skin.css";
					}
					else
					{
						htSheets[sID] = "";
					}
					if (DotNetNuke.Common.Globals.PerformanceSetting != DotNetNuke.Common.Globals.PerformanceSettings.NoCaching)
					{
						DataCache.SetCache("CSS", htSheets);
					}
				}
				if (htSheets[sID].ToString() != "")
				{
					oLink = new System.Web.UI.HtmlControls.HtmlGenericControl("LINK");
					oLink.ID = sID;
					oLink.Attributes["rel"] = "stylesheet";
					oLink.Attributes["type"] = "text/css";
					oLink.Attributes["href"] = htSheets[sID].ToString();
					ctlCSS.Controls.Add(oLink);
				}

				sID = DotNetNuke.Common.Globals.CreateValidID(oPortalSettings.ActiveTab.SkinSrc.Replace(".ascx", ".css"));      
				if (htSheets.ContainsKey(sID) == false)
				{   // is this Cached?
					if (File.Exists(Server.MapPath(oPortalSettings.ActiveTab.SkinSrc.Replace(".ascx", ".css"))))
					{
						htSheets[sID] = oPortalSettings.ActiveTab.SkinSrc.Replace(".ascx", ".css");
					}
					else
					{
						htSheets[sID] = "";
					}
					if (DotNetNuke.Common.Globals.PerformanceSetting != DotNetNuke.Common.Globals.PerformanceSettings.NoCaching)
					{
						DataCache.SetCache("CSS", htSheets);
					}
				}
				if (htSheets[sID].ToString() != "")
				{
					oLink = new System.Web.UI.HtmlControls.HtmlGenericControl("LINK");
					oLink.ID = sID;
					oLink.Attributes["rel"] = "stylesheet";
					oLink.Attributes["type"] = "text/css";
					oLink.Attributes["href"] = htSheets[sID].ToString();
					ctlCSS.Controls.Add(oLink);
				}

				sID = DotNetNuke.Common.Globals.CreateValidID(oPortalSettings.HomeDirectory);
				oLink = new System.Web.UI.HtmlControls.HtmlGenericControl("LINK");
				oLink.ID = sID;
				oLink.Attributes["rel"] = "stylesheet";
				oLink.Attributes["type"] = "text/css";
				oLink.Attributes["href"] = oPortalSettings.HomeDirectory + "portal.css";
				ctlCSS.Controls.Add(oLink);

				//where is the module.css file
				if (IsLocalVirtualPath(ModuleControlSrc))
				{
					sID = DotNetNuke.Common.Globals.CreateValidID(ModuleControlSrc.Substring(0, ModuleControlSrc.LastIndexOf("/")));
					if (htSheets.ContainsKey(sID) == false)
					{   // is this Cached?
						if (File.Exists(Server.MapPath(ModuleControlSrc.Substring(0,ModuleControlSrc.LastIndexOf("/") + 1)) + "module.css"))
						{
							htSheets[sID] = ModuleControlSrc.Substring(0, ModuleControlSrc.LastIndexOf("/") + 1) + "module.css";
						}
						else
						{
							htSheets[sID] = "";
						}
						if (DotNetNuke.Common.Globals.PerformanceSetting != DotNetNuke.Common.Globals.PerformanceSettings.NoCaching)
						{
							DataCache.SetCache("CSS", htSheets);
						}
					}
					// The FindControl check stops a second link with the same id from being added.
					if (htSheets[sID].ToString() != "" && ctlCSS != null && ctlCSS.FindControl(sID) == null)
					{
						oLink = new System.Web.UI.HtmlControls.HtmlGenericControl("LINK");
						oLink.ID = sID;
						oLink.Attributes["rel"] = "stylesheet";
						oLink.Attributes["type"] = "text/css";
						oLink.Attributes["href"] = htSheets[sID].ToString();
						ctlCSS.Controls.AddAt(0, oLink); //inserted at beginning so can be overriden in skin.css
					}
				}
			}
		}
		private static bool IsLocalVirtualPath(string sPath)
		{
			if (sPath == null || sPath.IndexOf('\\') >= 0 || sPath.IndexOf(':') >= 0)
			{
				return false;
			}
			return (sPath.StartsWith("/") && !sPath.StartsWith("//")) || sPath.StartsWith("~/");
		}

		#endregion
	}
}
