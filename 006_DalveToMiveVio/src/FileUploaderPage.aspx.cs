/*
 * Serves a page, run inside an iframe, that hosts an upload control and reports results to the
 * parent window through JavaScript. Lazy properties parse the tab, portal, module control path and
 * flat-view flag from the query string. On load, ManageStyleSheets fills the CSS placeholder with
 * stylesheet links, and a script on the first request asks the parent to resize the iframe. When
 * the uploader raises FileUploaderExecuted, the handler registers a script that calls one of
 * several parent-window functions. Render buffers the whole page so that a fixed credit span can
 * be cut from the markup.
 */
namespace DalveTo.MiveVio
{
	using System;
	using System.Web.UI;
	using DotNetNuke.Common;
	using DotNetNuke.Services.Exceptions;
	using DotNetNuke.Entities.Portals;
	using DotNetNuke.Common.Utilities;
	using System.Collections;
	using System.IO;
	using DotNetNuke.Entities.Modules;
	using DotNetNuke.Entities.Tabs;
	using DotNetNuke.Entities.Users;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class FileUploaderPage : Page
	{
		// Control Declarations
		protected System.Web.UI.WebControls.PlaceHolder CSS;

		#region Web Form Designer generated code

		/// <summary>
		/// -1 means the value has not been read yet. While it stays -1 the getter parses again on
		/// each access, so a missing or non-numeric xstid keeps returning -1.
		/// </summary>
		private int _iTabID = -1;
		private int _iPortalID = -1;
		private string _sModuleControlSrc = "";
		/// <summary>
		/// new bool() is false, and IsFlatView also uses false as its "not read" marker, so a
		/// parsed false is parsed again on each access.
		/// </summary>
		private bool _bIsFlatView = new bool();
		protected XSFileUploader xsFileUploader;

		public int TabID 
		{
			get 
			{
				if(_iTabID == -1)
				{
					if(this.Page.Request.QueryString["xstid"] != null)
					{
						try
						{
							// int.Parse throws on empty, non-numeric or out-of-range text; the
							// catch turns each of these into -1.
							_iTabID = int.Parse(this.Page.Request.QueryString["xstid"]);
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
				if(_iPortalID == -1)
				{
					if(this.Page.Request.QueryString["xspid"] != null)
					{
						try
						{
							_iPortalID = int.Parse(this.Page.Request.QueryString["xspid"]);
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
				if(_sModuleControlSrc == "")
				{
					if(this.Page.Request.QueryString["xsmcs"] != null)
					{
						try
						{
							// ManageStyleSheets expects the decoded value to contain a '/' so that
							// it can cut off the module folder.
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
		
		public bool IsFlatView 
		{
			get 
			{
				if(_bIsFlatView == false)
				{
					if(this.Page.Request.QueryString["xsifv"] != null)
					{
						try
						{
							_bIsFlatView = bool.Parse(this.Page.Request.QueryString["xsifv"]);
						}
						catch 
						{
							_bIsFlatView = false;
						}
					}
				}
				return _bIsFlatView;
			}
		}

		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			// InitializeComponent runs first so that the uploader and Load handlers are attached
			// before the rest of the page lifecycle.
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.xsFileUploader.FileUploaderExecuted += new System.EventHandler(this.xsFileUploader_FileUploaderExecuted);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		#endregion

		// Events
		#region Events

		private void Page_Load(object sender, System.EventArgs e)
		{
			try
			{
				// Any exception from stylesheet or script setup, such as a path without '/' or a
				// failed tab lookup, is passed to ProcessModuleLoadException.
				SetupUI();
			}
			catch(Exception exc) // Module failed to load
			{
				DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(this, exc);
			}
		}

		protected override void Render(HtmlTextWriter writer)
		{
			// Strip the NeatUpload "Powered by" link from the rendered HTML

			System.IO.StringWriter oInitialSR = new System.IO.StringWriter();
			HtmlTextWriter oInitialHTMLWriter = new HtmlTextWriter(oInitialSR);

			// The page renders into memory first so that the markup can be edited as one string
			// before it reaches the real writer.
			base.Render(oInitialHTMLWriter);
			oInitialHTMLWriter.Close();

			// This section will Return the content of the written string.
			string sFinal = oInitialSR.ToString();
			string strOld = "<span style=\"font-size:smaller;\">&nbsp;(Powered&nbsp;by&nbsp;<a target=\"_blank\" href=\"http://www.brettle.com/neatupload\">NeatUpload</a>)</span>";
			string strNew = "";
			// Replace needs an exact match, so any change in the span's attributes or spacing
			// leaves it in place; without a match the markup passes through unchanged.
			string sFinalConverted = sFinal.Replace(strOld, strNew);
			writer.Write(sFinalConverted);

		}

		#endregion

		// Functions
		#region Functions

		private void SetupUI()
		{
			ManageStyleSheets();

			// The resize script is registered only on the first request; postbacks from the
			// uploader don't register it again.
			if(!Page.IsPostBack)
			{
				string str="";

				str += "<script language=\"javascript\" src=\"" + ResolveUrl("../../JavaScripts/xshelp.js") + "\" type=\"text/javascript\"></script>";
				str += "<script language='javascript'>";
				// The hosting parent window must define resizeIFrame; the body's scroll width is
				// passed to it.
				str += "window.parent.resizeIFrame(document.body.scrollWidth);";
				str += "</script>";

				Page.ClientScript.RegisterStartupScript(this.GetType(), "XSFileUploaderPage", str);
			}
		}

		private void ManageStyleSheets() 
		{
			PortalAliasInfo oPortalAliasInfo = new PortalAliasInfo();
			oPortalAliasInfo.PortalID = this.PortalID; 

			// PortalSettings is built from TabID and an alias that carries only the query portal
			// ID; its ActiveTab supplies the skin paths below.
			PortalSettings ps = new PortalSettings(this.TabID, oPortalAliasInfo);

			Control ctlCSS = this.FindControl("CSS");
			if (ctlCSS != null) 
			{
				string CacheKey;
				HtmlGenericControl objCSS;
				// The shared "CSS" cache maps an ID built from a path to the stylesheet href, or
				// to "" when the file was checked and not found, so File.Exists runs once per
				// cached path.
				Hashtable csslist = (Hashtable)(DataCache.GetCache("CSS"));
				
				if (csslist == null)
				{
					csslist = new Hashtable();
				}

				// host stylesheet
				CacheKey = Globals.CreateValidID(Globals.HostPath);
				objCSS = new HtmlGenericControl("LINK");
				objCSS.ID = CacheKey;
				objCSS.Attributes["rel"] = "stylesheet";
				objCSS.Attributes["type"]= "text/css";
				// The host and portal stylesheets are added without a file check or a cache entry.
				objCSS.Attributes["href"]= Globals.HostPath + "default.css";
				ctlCSS.Controls.Add(objCSS);
				
				// tab skin
				CacheKey = Globals.CreateValidID(ps.ActiveTab.SkinPath);
				if (!csslist.ContainsKey(CacheKey))
				{
					if (System.IO.File.Exists(Server.MapPath(ps.ActiveTab.SkinPath) + "skin.css"))
					{
						csslist[CacheKey] = ps.ActiveTab.SkinPath + "skin.css";
					}
					else
					{
						csslist[CacheKey] = "";
					}
					// With caching off, the list still serves this request but is not stored.
					if (Globals.PerformanceSetting != Globals.PerformanceSettings.NoCaching)
						DataCache.SetCache("CSS", csslist);
				}
				if (csslist[CacheKey].ToString() != "") 
				{
					objCSS = new HtmlGenericControl("LINK");
					objCSS.ID = CacheKey;
					objCSS.Attributes["rel"] = "stylesheet";
					objCSS.Attributes["type"] = "text/css";
					objCSS.Attributes["href"] = csslist[CacheKey].ToString();
					ctlCSS.Controls.Add(objCSS);
				}
				
				// container skin
				CacheKey = Globals.CreateValidID(ps.ActiveTab.SkinSrc.Replace(".ascx", ".css"));
				if (!csslist.ContainsKey(CacheKey))
				{
					if (System.IO.File.Exists(Server.MapPath(ps.ActiveTab.SkinSrc.Replace(".ascx", ".css"))))
					{
						csslist[CacheKey] = ps.ActiveTab.SkinSrc.Replace(".ascx", ".css");
					}
					else
					{
						csslist[CacheKey] = "";
					}
					if (Globals.PerformanceSetting != Globals.PerformanceSettings.NoCaching)
						DataCache.SetCache("CSS", csslist);
				}
				if (csslist[CacheKey].ToString() != "") 
				{
					objCSS = new HtmlGenericControl("LINK");
					objCSS.ID = CacheKey;
					objCSS.Attributes["rel"] = "stylesheet";
					objCSS.Attributes["type"]= "text/css";
					objCSS.Attributes["href"] = csslist[CacheKey].ToString();
					ctlCSS.Controls.Add(objCSS);
				} 

				// portal stylesheet
				CacheKey = Globals.CreateValidID(ps.HomeDirectory);
				objCSS = new HtmlGenericControl("LINK");
				objCSS.ID = CacheKey;
				objCSS.Attributes["rel"]="stylesheet";
				objCSS.Attributes["type"]="text/css";
				objCSS.Attributes["href"]=ps.HomeDirectory + "portal.css";
				ctlCSS.Controls.Add(objCSS);
				
				// Module specific stylesheet
				CacheKey = Globals.CreateValidID(this.ModuleControlSrc.Substring(0, this.ModuleControlSrc.LastIndexOf("/")));
				if (!csslist.ContainsKey(CacheKey))
				{
					if (System.IO.File.Exists(Server.MapPath(this.ModuleControlSrc.Substring(0, this.ModuleControlSrc.LastIndexOf("/") + 1)) + "module.css"))
					{
						csslist[CacheKey] = ModuleControlSrc.Substring(0, ModuleControlSrc.LastIndexOf("/") + 1) + "module.css";
					}
					else
					{
						csslist[CacheKey] = "";
					}
					if (Globals.PerformanceSetting != Globals.PerformanceSettings.NoCaching)
						DataCache.SetCache("CSS", csslist);
				}
				// The FindControl check keeps a second link with the same ID out of the
				// placeholder. AddAt(0) puts the module stylesheet ahead of the host, skin and
				// portal links.
				if (csslist[CacheKey].ToString() != "" & ctlCSS != null && ctlCSS.FindControl(CacheKey) == null) 
				{
					objCSS = new HtmlGenericControl("LINK");
					objCSS.ID = CacheKey;
					objCSS.Attributes["rel"]= "stylesheet";
					objCSS.Attributes["type"] = "text/css";
					objCSS.Attributes["href"]= csslist[CacheKey].ToString();
					ctlCSS.Controls.AddAt(0, objCSS);
				}		
			}
		}
	
		private void xsFileUploader_FileUploaderExecuted(object sender, EventArgs e)
		{
			// Now generate the javascript that will call the parent window method on this page and we are done
			XSFileUploaderExecutedEventArgs oXSEventArgs = (XSFileUploaderExecutedEventArgs) e;

			string str = "";

			str += "<script language='javascript'>";

			str += oXSEventArgs.JavaScript;

			string strReturnToParentJavascript = "";

			// Branches are tried in order: document properties win over a multi-document result,
			// and the view mode decides only when neither applies.
			if( oXSEventArgs != null)
			{
				if(oXSEventArgs.ShowDocumentProperties == true)
				{
					// If we have to show the document properties we dont want to recalculate the contents of the current page
					strReturnToParentJavascript = "window.parent.fileUploaderExecuted(" + oXSEventArgs.DocumentId + ",'" + oXSEventArgs.IsFolderModerated.ToString().ToLower() + "');";
				}
				else if(oXSEventArgs.DocumentIds != null)
				{
					// now we want to show the unzip successfully page
					string sDocumentIds = string.Empty;
					foreach(int iDocID in oXSEventArgs.DocumentIds)
					{
						// For example, IDs 4 and 7 build "4|7|", and TrimEnd yields "4|7" for the
						// parent's unzip handler.
						sDocumentIds += iDocID.ToString() + "|" ;
					}
					strReturnToParentJavascript = "window.parent.fileUploaderExecutedUnzip('" + sDocumentIds.TrimEnd(new char[]{'|'}) + "');";
				}
				else if(IsFlatView == false)
				{
					// Outside flat view the parent refreshes its detail panes with -1; in flat
					// view the parent page reloads itself.
					strReturnToParentJavascript = "window.parent.displayDetailPanes(-1);";
				}
				else
				{
					strReturnToParentJavascript = "window.parent.location.href=window.parent.location.href;";
				}
			}

			str += strReturnToParentJavascript;
			str += "</script>";

			// The fixed key limits this block to one registration per request.
			Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "XSFileUploader2" , str);
		}

		#endregion

	}

}
