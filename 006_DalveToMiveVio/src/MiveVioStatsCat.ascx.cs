/*
 * Shows per-category statistics for the portal in a paged, sortable DataGrid, filtered by an
 * optional user name and optional start and end dates. Page_Load rebuilds per-request UI on every
 * request, and only on the first request localizes the controls and calls BindData. Each later
 * refresh changes grid state and then calls BindData again; these refreshes come from the view
 * button, the pager images, the jump lists, the page-size list and the sort headers. BindData
 * validates the filters and asks MiveVioController for a total count, which becomes
 * VirtualItemCount, then fetches one page and rebuilds the pager. Sort state and a few flags
 * survive postbacks in ViewState, and the Details command fills a separate table for one category.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Collections;
using System.Data;
using System.ComponentModel;
using System.Data.SqlClient;
using DotNetNuke;
using DotNetNuke.Entities.Users;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.UI.Utilities;
using Microsoft.ApplicationBlocks.Data;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// Abstract DotNetNuke module control; implementing IActionable is what makes ModuleActions
	/// supply this module's menu entries.
	/// </summary>
	public abstract class MiveVioStatsCat : DotNetNuke.Entities.Modules.PortalModuleBase, DotNetNuke.Entities.Modules.IActionable
	{
		/// <summary>
		/// Uses custom paging: VirtualItemCount holds the total row count from the controller and
		/// only the current page is bound, so TotalPages, LastPage and the pager all work from that
		/// count rather than from the bound rows.
		/// </summary>
		protected System.Web.UI.WebControls.DataGrid dgDocument;
		/// <summary>
		/// Every pager image, top and bottom, is handled by imgNavigation_Command, which switches
		/// on its CommandArgument; each top button is kept in the same state as its bottom twin.
		/// </summary>
		protected System.Web.UI.WebControls.ImageButton imgFirstTop;
		protected System.Web.UI.WebControls.ImageButton imgPreviousTop;
		protected System.Web.UI.WebControls.ImageButton imgNextTop;
		protected System.Web.UI.WebControls.ImageButton imgLastTop;
		protected System.Web.UI.WebControls.ImageButton imgPrevious;
		protected System.Web.UI.WebControls.ImageButton imgNext;
		protected System.Web.UI.WebControls.ImageButton imgLast;
		protected System.Web.UI.WebControls.ImageButton imgFirst;
		protected System.Web.UI.WebControls.Label lblPageCount;
		protected System.Web.UI.WebControls.Label lblPageSize;
		/// <summary>
		/// Refilled with fixed sizes on every successful bind by SetupNavigationStatistics.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList cboPageSize;
		protected System.Web.UI.WebControls.Label lblTotalRecords;
		protected System.Web.UI.WebControls.Label lblRecordCount;
		/// <summary>
		/// Both jump lists carry one item per page, with a one-based text and a zero-based page
		/// index as value.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList cboJumpToPageTop;
		protected System.Web.UI.WebControls.DropDownList cboJumpToPage;
		/// <summary>
		/// Shown in place of the grid and both navigation tables whenever a bind finds no rows.
		/// </summary>
		protected System.Web.UI.WebControls.Label lblDocument;
		protected System.Web.UI.HtmlControls.HtmlTable tbNav1;
		protected System.Web.UI.HtmlControls.HtmlTable tbNav2;
		protected System.Web.UI.WebControls.ImageButton cmdEdit;
		protected System.Web.UI.WebControls.HyperLink lnkDownload;
		protected System.Web.UI.WebControls.Label lblCategory;
		protected System.Web.UI.WebControls.Label lblDateStart;
		/// <summary>
		/// HRef is reset on every request by SetupUI to open the popup calendar for txtDateStart.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlAnchor cmdDateStart;
		protected System.Web.UI.HtmlControls.HtmlImage imgDateStart;
		protected System.Web.UI.WebControls.TextBox txtDateStart;
		protected System.Web.UI.WebControls.Label lblDateEnd;
		protected System.Web.UI.WebControls.TextBox txtDateEnd;
		protected System.Web.UI.HtmlControls.HtmlAnchor cmdDateEnd;
		protected System.Web.UI.HtmlControls.HtmlImage imgDateEnd;
		protected System.Web.UI.WebControls.CompareValidator valDateStartCompare;
		/// <summary>
		/// ValidateData marks this validator and valDateEndDataType invalid when the matching date
		/// text fails DateTime.Parse.
		/// </summary>
		protected System.Web.UI.WebControls.CompareValidator valDateStartDataType;
		protected System.Web.UI.WebControls.CompareValidator valDateEndCompare;
		protected System.Web.UI.WebControls.CompareValidator valDateEndDataType;
		protected System.Web.UI.WebControls.Label lblMessage;

		protected System.Web.UI.WebControls.LinkButton cmdViewStatistics;
		protected System.Web.UI.HtmlControls.HtmlGenericControl divMiveVio;
		protected System.Web.UI.WebControls.Label lblUser;
		protected System.Web.UI.WebControls.TextBox txtUser;
		protected System.Web.UI.HtmlControls.HtmlAnchor cmdUser;
		protected System.Web.UI.HtmlControls.HtmlImage imgUser;
		protected System.Web.UI.WebControls.CustomValidator valUser;
		protected System.Web.UI.WebControls.Label lblDetDocumentName;
		protected System.Web.UI.WebControls.Label lblDetDocumentDownloads;
		/// <summary>
		/// Hidden on every request by SetupUI and made visible only by the Details grid command, so
		/// details never carry over to a later postback.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlTable tbDetails;
		protected System.Web.UI.WebControls.Repeater repDetDocumentDownloads;
		protected System.Web.UI.WebControls.Label lblDetTabName;
		protected System.Web.UI.WebControls.Label lblDetTabNameValue;
		protected System.Web.UI.WebControls.Label lblFilterOptions;
		protected System.Web.UI.WebControls.HyperLink cmdBack;
		protected System.Web.UI.WebControls.Label lblCategoryViews;
		protected System.Web.UI.WebControls.Label lblDetCategoryHierarchy;
		protected System.Web.UI.WebControls.Label lblDetCategoryHierarchyValue;
		protected System.Web.UI.WebControls.Label lblDetCategoryViews;

		/// <summary>
		/// Default to true; only the public properties below read or change them.
		/// </summary>
		private bool _bDisplayDocumentDescription = true;

		private bool _bDisplayDocumentSize = true;

		/// <summary>
		/// Kept in ViewState under "SFN"; returns null until a header is first clicked, and
		/// BindData then passes a null sort expression.
		/// </summary>
		private string SortFieldName
		{
			get
			{
				if (ViewState["SFN"] != null)
					return ViewState["SFN"].ToString();
				else
					return null;
			}
			set
			{
				ViewState["SFN"] = value;
			}
		}

		/// <summary>
		/// Defaults to "ASC" until dgDocument_SortCommand stores a direction.
		/// </summary>
		private string SortFieldDirection
		{
			get
			{
				if (ViewState["SFD"] != null)
					return ViewState["SFD"].ToString();
				else
					return "ASC";
			}
			set
			{
				ViewState["SFD"] = value;
			}
		}

		/// <summary>
		/// Reads true while unset, so SetupUIFirstLoad localizes the grid headers once and then
		/// stores false to skip it on later loads.
		/// </summary>
		protected bool LocalizeDataGrid
		{
			get
			{
				return ((ViewState["LDG"] == null) || (bool)ViewState["LDG"]);
			}
			set
			{
				ViewState["LDG"] = value;
			}
		}

		/// <summary>
		/// Reads -1 until a value has been stored in ViewState.
		/// </summary>
		public int FolderOrCategoryID
		{
			get
			{
				if (ViewState["FCId"] != null)
					return (int)ViewState["FCId"];
				else
					return -1;
			}
			set
			{
				ViewState["FCId"] = value;
			}
		}

		/// <summary>
		/// Reads false unless true has been stored; IsFlatView below follows the same rule.
		/// </summary>
		public bool IsFolderTree
		{
			get
			{
				return ((ViewState["IsFT"] != null) && (bool)ViewState["IsFT"]);
			}
			set
			{
				ViewState["IsFT"] = value;
			}
		}

		public bool IsFlatView
		{
			get
			{
				return ((ViewState["IsFV"] != null) && (bool)ViewState["IsFV"]);
			}
			set
			{
				ViewState["IsFV"] = value;
			}
		}

		/// <summary>
		/// Replaced with a new builder by SetupUI on each request and written out in
		/// Page_PreRender.
		/// </summary>
		private StringBuilder _oJavaScript;

		protected StringBuilder JavaScript
		{
			get
			{
				return _oJavaScript;
			}
			set
			{
				_oJavaScript = value;
			}
		}

		private bool _bAllowDocumentAdd;

		private bool _bAllowDocumentEdit;

		/// <summary>
		/// Plain fields, unlike the ViewState-backed properties, so these flags reset to false on
		/// every request unless set again.
		/// </summary>
		protected bool AllowDocumentAdd
		{
			get
			{
				return _bAllowDocumentAdd;
			}
			set
			{
				_bAllowDocumentAdd = value;
			}
		}

		protected bool AllowDocumentEdit
		{
			get
			{
				return _bAllowDocumentEdit;
			}
			set
			{
				_bAllowDocumentEdit = value;
			}
		}

		public bool DisplayDocumentDescription
		{
			get
			{
				return _bDisplayDocumentDescription;
			}
			set
			{
				_bDisplayDocumentDescription = value;
			}
		}

		public bool DisplayDocumentSize
		{
			get
			{
				return _bDisplayDocumentSize;
			}
			set
			{
				_bDisplayDocumentSize = value;
			}
		}

		/// <summary>
		/// Stored in ViewState under "CPI" with a default of 0; the paging code in this file reads
		/// and writes dgDocument.CurrentPageIndex directly instead.
		/// </summary>
		protected int CurrentPageIndex
		{
			get
			{
				if (ViewState["CPI"] != null)
					return (int)ViewState["CPI"];
				else
					return 0;
			}
			set
			{
				ViewState["CPI"] = value;
			}
		}

		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent runs before base.OnInit so the Load and PreRender handlers are
		/// attached before those events fire.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}

		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.cmdViewStatistics.Click += new System.EventHandler(this.cmdViewStatistics_Click);
			this.cboPageSize.SelectedIndexChanged += new System.EventHandler(this.cboPageSize_SelectedIndexChanged);
			this.imgFirstTop.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.imgPreviousTop.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.cboJumpToPageTop.SelectedIndexChanged += new System.EventHandler(this.cboJumpToPage_SelectedIndexChanged);
			this.imgNextTop.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.imgLastTop.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.dgDocument.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgDocument_ItemCommand);
			this.dgDocument.SortCommand += new System.Web.UI.WebControls.DataGridSortCommandEventHandler(this.dgDocument_SortCommand);
			this.dgDocument.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgDocument_ItemDataBound);
			this.imgFirst.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.imgPrevious.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.cboJumpToPage.SelectedIndexChanged += new System.EventHandler(this.cboJumpToPage_SelectedIndexChanged);
			this.imgNext.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.imgLast.Command += new System.Web.UI.WebControls.CommandEventHandler(this.imgNavigation_Command);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new EventHandler(Page_PreRender);
		}

		#endregion

		/// <summary>
		/// Registers the script block built in SetupUI as a startup script under the key
		/// "MiveVioStatsFol"; a second registration with the same type and key on one page is
		/// ignored.
		/// </summary>
		private void Page_PreRender(object sender, EventArgs e)
		{
			if (JavaScript != null)
			{
				Page.ClientScript.RegisterStartupScript(this.GetType(), "MiveVioStatsFol", JavaScript.ToString());
			}
		}

		/// <summary>
		/// SetupUI must run on postbacks too, because it rebuilds the script block and calendar
		/// links and hides the details table. First-load setup and binding run only on the initial
		/// request, since postback handlers call BindData themselves. Any exception is handed to
		/// the DotNetNuke module exception handler instead of escaping.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			try
			{
				SetupUI();
				if (!Page.IsPostBack)
				{
					SetupUIFirstLoad();
					BindData();
				}
			}
			catch (Exception exc)
			{
				Exceptions.ProcessModuleLoadException(this, exc);
			}
		}

		/// <summary>
		/// Re-queries with the current filters but keeps the current page index; BindData pulls
		/// that index back if the new total has fewer pages.
		/// </summary>
		private void cmdViewStatistics_Click(object sender, System.EventArgs e)
		{
			BindData();
		}
		
		/// <summary>
		/// Runs only on the first request; the texts, images and links set here are carried across
		/// postbacks by the controls' view state.
		/// </summary>
		private void SetupUIFirstLoad()
		{
			lblDocument.Visible = false;
			lblDocument.Text = DotNetNuke.Services.Localization.Localization.GetString("lblDocument.Text", this.LocalResourceFile);

			if (LocalizeDataGrid)
			{
				dgDocument.Columns[0].FooterText = ".";
				DotNetNuke.Services.Localization.Localization.LocalizeDataGrid(ref dgDocument, this.LocalResourceFile);
				// Storing false keeps later first loads of this control state from localizing the
				// columns a second time.
				LocalizeDataGrid = false;
			}

			lblPageSize.Text = DotNetNuke.Services.Localization.Localization.GetString("lblPageSize.Text", this.LocalResourceFile);
			lblTotalRecords.Text = DotNetNuke.Services.Localization.Localization.GetString("lblTotalRecords.Text", this.LocalResourceFile);

			string sImageUrl = "";
			string sToolTip = "";

			// Every pager image starts with its "Off" image; SetupNavigationPager replaces these
			// after a successful bind.
			sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgFirst.ImageUrlOff", this.LocalResourceFile);
			sToolTip = DotNetNuke.Services.Localization.Localization.GetString("imgFirst.Text", this.LocalResourceFile);
			imgFirst.ImageUrl = sImageUrl;
			imgFirst.ToolTip = sToolTip;
			imgFirst.Attributes.Add("onclick", "processRequest('');");
			imgFirstTop.ImageUrl = sImageUrl;
			imgFirstTop.ToolTip = sToolTip;
			imgFirstTop.Attributes.Add("onclick", "processRequest('');");

			sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgLast.ImageUrlOff", this.LocalResourceFile);
			sToolTip = DotNetNuke.Services.Localization.Localization.GetString("imgLast.Text", this.LocalResourceFile);
			imgLast.ImageUrl = sImageUrl;
			imgLast.ToolTip = sToolTip;
			imgLastTop.ImageUrl = sImageUrl;
			imgLastTop.ToolTip = sToolTip;

			sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgNext.ImageUrlOff", this.LocalResourceFile);
			sToolTip = DotNetNuke.Services.Localization.Localization.GetString("imgNext.Text", this.LocalResourceFile);
			imgNext.ImageUrl = sImageUrl;
			imgNext.ToolTip = sToolTip;
			imgNextTop.ImageUrl = sImageUrl;
			imgNextTop.ToolTip = sToolTip;

			sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgPrevious.ImageUrlOff", this.LocalResourceFile);
			sToolTip = DotNetNuke.Services.Localization.Localization.GetString("imgPrevious.Text", this.LocalResourceFile);
			imgPrevious.ImageUrl = sImageUrl;
			imgPrevious.ToolTip = sToolTip;
			imgPreviousTop.ImageUrl = sImageUrl;
			imgPreviousTop.ToolTip = sToolTip;

			imgDateStart.Src = DotNetNuke.Services.Localization.Localization.GetString("imgDateStart.ImageUrl", this.LocalResourceFile);
			imgDateStart.Alt = DotNetNuke.Services.Localization.Localization.GetString("imgDtateStart.AlternateText", this.LocalResourceFile);
			// Copies the alt text into title as well, so it also shows as a tooltip.
			imgDateStart.Attributes.Add("title", imgDateStart.Alt);	
	
			imgDateEnd.Src = DotNetNuke.Services.Localization.Localization.GetString("imgDateEnd.ImageUrl", this.LocalResourceFile);
			imgDateEnd.Alt = DotNetNuke.Services.Localization.Localization.GetString("imgDtateEnd.AlternateText", this.LocalResourceFile);
			imgDateEnd.Attributes.Add("title", imgDateEnd.Alt);

			imgUser.Src = DotNetNuke.Services.Localization.Localization.GetString("imgUser.ImageUrl", this.LocalResourceFile);
			imgUser.Alt = DotNetNuke.Services.Localization.Localization.GetString("imgUser.AlternateText", this.LocalResourceFile);

			// The culture name is passed to the user picker as the "xsl" parameter.
			string sCurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture.ToString();
			
			// Builds an absolute URL to the user picker page via GetFullUrl, adding the tab,
			// portal, local resource file, culture and module path. It also adds the ClientID of
			// txtUser, which the page passes as "xsrccid".
			cmdUser.Attributes.Add("href", "javascript:popUp3('" + 
				GetFullUrl(ResolveUrl("/DesktopModules/MiveVio/Components/UserPicker/XSUserPickerPage.aspx?tabid=")) + 
				TabId.ToString() + 
				"&xspid=" + 
				PortalId + 
				"&xslrf=" + 
				LocalResourceFile +
				"&xsl=" + 
				sCurrentCulture + 
				"&xsmcs=" + 
				ModulePath + 
				"&xsrccid=" + 
				txtUser.ClientID + "', 'Statistics');");


			// The back link defaults to this tab and is replaced by a URL built from return
			// parameters only when the request URL carries them.
			Hashtable oParameters = XSSecurity.GetReturnUrlParameters(Page.Request.Url);

			string sBackUrl = DotNetNuke.Common.Globals.NavigateURL(TabId);

			if (oParameters != null)
				sBackUrl = XSSecurity.GetNavigateUrl(TabId, "", oParameters);

			cmdBack.NavigateUrl = sBackUrl;
		}

        /// <summary>
        /// Get Full Url
        /// </summary>
        /// <param name="sRelativeUrl">Relative Url</param>
        public string GetFullUrl(string sRelativeUrl)
        {
            HttpRequest oRequest = HttpContext.Current.Request;
            Uri oUri = oRequest.Url;

            // The port is written only when it is not the default for the scheme, so plain http on
            // 80 yields no ":80".
            string port = oUri.IsDefaultPort ? string.Empty : string.Format(":{0}", oRequest.Url.Port);
            return string.Format("{0}://{1}{2}{3}" + sRelativeUrl, oUri.Scheme, oUri.Host, port, oRequest.ApplicationPath);
        }

		/// <summary>
		/// Per-request setup: JavaScript becomes a single script tag for xsutils.js resolved
		/// relative to this control, replacing whatever the builder held before.
		/// </summary>
		private void SetupUI()
		{
			StringBuilder sbJs = new StringBuilder();
			sbJs.Append("<script language=\"javascript\" src=\"" + this.ResolveUrl("JavaScripts/xsutils.js") + "\"" + " type=\"text/javascript\"></script>");
			JavaScript = sbJs;
            
			cmdDateStart.HRef = DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(((TextBox)this.txtDateStart));
			cmdDateEnd.HRef = DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(((TextBox)this.txtDateEnd));

			// Hiding the details table here means only a postback that runs the Details command
			// shows it.
			tbDetails.Visible = false;
		}

		/// <summary>
		/// Header rows get the sort arrow from SetupDatagridSort. Data rows whose template contains
		/// a cmdDetails button get its localized image and tooltip.
		/// </summary>
		private void dgDocument_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			if (e.Item.ItemType == System.Web.UI.WebControls.ListItemType.Header)
			{
				System.Web.UI.WebControls.DataGrid oDataGrid = (System.Web.UI.WebControls.DataGrid)sender;
				SetupDatagridSort(e);
			}
			if (e.Item.ItemType == System.Web.UI.WebControls.ListItemType.Item || e.Item.ItemType == System.Web.UI.WebControls.ListItemType.AlternatingItem || e.Item.ItemType == System.Web.UI.WebControls.ListItemType.SelectedItem)
			{
				if (e.Item.FindControl("cmdDetails") != null)
				{
					ImageButton cmdDetails = (System.Web.UI.WebControls.ImageButton)e.Item.FindControl("cmdDetails");
					cmdDetails.ImageUrl = DotNetNuke.Services.Localization.Localization.GetString("cmdDetails.ImageUrl", this.LocalResourceFile);
					cmdDetails.ToolTip = DotNetNuke.Services.Localization.Localization.GetString("cmdDetails.AlternateText", this.LocalResourceFile);
				}
			}
		}
		
		/// <summary>
		/// Reacts only when the CommandArgument, not the CommandName, equals "Details". The table
		/// is shown before validation, so invalid filters still show it with the values it already
		/// had. The grid's DataKeys hold CategoryID, because BindData sets DataKeyField.
		/// </summary>
		private void dgDocument_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
            if (e.CommandArgument.ToString() == "Details")
			{
                tbDetails.Visible = true;
                ValidateData();
                if (Page.IsValid)
                {
                    // The first cell's text of the clicked row is shown as the category hierarchy.
                    lblDetCategoryHierarchyValue.Text = e.Item.Cells[0].Text;

                    UserInfo oUser = null;
                    int nUserId = Int32.MinValue;
                    if (txtUser.Text.Trim() != string.Empty)
                    {
                        // If the name matches no user in this portal, nUserId stays
                        // Int32.MinValue, the same value sent when the box is empty.
                        oUser = UserController.GetUserByName(PortalId, txtUser.Text.Trim(), false);
                        if (oUser != null)
                        {
                            nUserId = oUser.UserID;
                        }
                    }

                    MiveVioController oController = new MiveVioController();
                    // Uses the same filter parsing as BindData: an empty date box becomes
                    // DateTime.MinValue and other text goes through DateTime.Parse.
                    ArrayList arrDocumentStats = oController.SelectCategoryStatsFK((int)dgDocument.DataKeys[e.Item.ItemIndex], nUserId, (txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim())),(txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateEnd.Text.Trim())));

                    // An empty result hides the repeater instead of binding an empty list.
                    if (arrDocumentStats.Count > 0)
                    {
                        repDetDocumentDownloads.Visible = true;
                        repDetDocumentDownloads.DataSource = arrDocumentStats;
    					repDetDocumentDownloads.DataBind();
                    }
                    else
                    {
                        repDetDocumentDownloads.Visible = false;
                    }                  
                }
            }
		}
		
		/// <summary>
		/// Ceiling of VirtualItemCount / PageSize, for example 41 rows at 10 per page gives 5, 40
		/// gives 4, and 0 rows gives 0.
		/// </summary>
		private int TotalPages(System.Web.UI.WebControls.DataGrid dg)
		{
			if ((dg.VirtualItemCount % dg.PageSize) == 0)
				return (dg.VirtualItemCount / dg.PageSize);
			else
				return (dg.VirtualItemCount / dg.PageSize) + 1;
		}
		
		/// <summary>
		/// Zero-based index of the last page: 41 rows at 10 per page gives 4, 40 gives 3, and 0
		/// rows gives -1.
		/// </summary>
		private int LastPage(System.Web.UI.WebControls.DataGrid dg)
		{
			if ((dg.VirtualItemCount % dg.PageSize) == 0)
				return (dg.VirtualItemCount / dg.PageSize) - 1;
			else
				return (dg.VirtualItemCount / dg.PageSize);
		}
		
		/// <summary>
		/// Fills the record count and page labels and rebuilds the page-size and jump lists; it
		/// runs only after a successful bind, because everything here reads the grid's current
		/// paging state.
		/// </summary>
		private void SetupNavigationStatistics()
		{
			lblRecordCount.Text = dgDocument.VirtualItemCount.ToString();

			lblPageCount.Text = DotNetNuke.Services.Localization.Localization.GetString("lblPageCount.Text", this.LocalResourceFile);
			// "{0}" becomes the one-based current page, or "0" when there are no pages, and "{1}"
			// the page total. For example, index 2 with 41 rows at 10 per page gives 3 and 5.
			lblPageCount.Text = lblPageCount.Text.Replace("{0}", TotalPages(dgDocument) == 0 ? "0" : (dgDocument.CurrentPageIndex + 1).ToString()).Replace("{1}", TotalPages(dgDocument).ToString());

			cboPageSize.Items.Clear();
			cboPageSize.Items.Add(new ListItem("10", "10"));
			cboPageSize.Items.Add(new ListItem("25", "25"));
			cboPageSize.Items.Add(new ListItem("50", "50"));
			cboPageSize.Items.Add(new ListItem("100", "100"));
			
			try
			{
				// If PageSize is not one of the four sizes, setting SelectedValue throws; the
				// empty catch then leaves the list on its default first item.
				cboPageSize.SelectedValue = dgDocument.PageSize.ToString();
			}
			catch
			{

			}

			cboJumpToPageTop.Items.Clear();
			cboJumpToPage.Items.Clear();
			for (int i=0; i < TotalPages(dgDocument); i++)
			{
				cboJumpToPageTop.Items.Add(new ListItem((i + 1).ToString(), i.ToString()));
				cboJumpToPage.Items.Add(new ListItem((i + 1).ToString(), i.ToString()));
			}
			// Works as a direct index because item i of each list carries page index i.
			cboJumpToPageTop.SelectedIndex = dgDocument.CurrentPageIndex;
			cboJumpToPage.SelectedIndex = dgDocument.CurrentPageIndex;			
		}
		
		/// <summary>
		/// Each button is either enabled, with its active image and its onclick removed, or
		/// disabled, with its "Off" image and onclick "return false;" so the browser cancels the
		/// postback. VirtualItemCount &gt; PageSize means there is more than one page. Removing
		/// onclick from the First buttons also drops the processRequest call that SetupUIFirstLoad
		/// added.
		/// </summary>
		private void SetupNavigationPager()
		{
			string sImageUrl = "";

			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex > 0)
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgFirst.ImageUrl", this.LocalResourceFile);
				imgFirst.Attributes.Remove("onclick");
				imgFirstTop.Attributes.Remove("onclick");
			}
			else
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgFirst.ImageUrlOff", this.LocalResourceFile);
				imgFirst.Attributes.Add("onclick", "return false;");
				imgFirstTop.Attributes.Add("onclick", "return false;");
			}
			imgFirst.ImageUrl = sImageUrl;
			imgFirstTop.ImageUrl = sImageUrl;
			
			// For example, 25 rows at 10 per page on index 2 gives LastPage 2, so Last and Next
			// are disabled here while First and Previous stay enabled.
			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPage(dgDocument))
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgLast.ImageUrl", this.LocalResourceFile);
				imgLast.Attributes.Remove("onclick");
				imgLastTop.Attributes.Remove("onclick");
			}
			else
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgLast.ImageUrlOff", this.LocalResourceFile);
				imgLast.Attributes.Add("onclick", "return false;");
				imgLastTop.Attributes.Add("onclick", "return false;");
			}
			imgLast.ImageUrl = sImageUrl;
			imgLastTop.ImageUrl = sImageUrl;
			
			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPage(dgDocument))
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgNext.ImageUrl", this.LocalResourceFile);
				imgNext.Attributes.Remove("onclick");
				imgNextTop.Attributes.Remove("onclick");
			}
			else
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgNext.ImageUrlOff", this.LocalResourceFile);
				imgNext.Attributes.Add("onclick", "return false;");
				imgNextTop.Attributes.Add("onclick", "return false;");
			}
			imgNext.ImageUrl = sImageUrl;
			imgNextTop.ImageUrl = sImageUrl;
			
			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex >= 1)
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgPrevious.ImageUrl", this.LocalResourceFile);
				imgPrevious.Attributes.Remove("onclick");
				imgPreviousTop.Attributes.Remove("onclick");
			}
			else
			{
				sImageUrl = DotNetNuke.Services.Localization.Localization.GetString("imgPrevious.ImageUrlOff", this.LocalResourceFile);
				imgPrevious.Attributes.Add("onclick", "return false;");
				imgPreviousTop.Attributes.Add("onclick", "return false;");
			}
			imgPrevious.ImageUrl = sImageUrl;
			imgPreviousTop.ImageUrl = sImageUrl;
		}
		
		/// <summary>
		/// "F", "P", "N" and "L" move to the first, previous, next and last page; any other
		/// argument leaves the index and only rebinds. Moving past the ends is blocked client-side
		/// by the disabled buttons; BindData also pulls an index above the last page back.
		/// </summary>
		protected void imgNavigation_Command(object sender, System.Web.UI.WebControls.CommandEventArgs e)
		{
			switch (e.CommandArgument.ToString())
			{
				case "F":
					dgDocument.CurrentPageIndex = 0;
					break;
				case "P":
					dgDocument.CurrentPageIndex = dgDocument.CurrentPageIndex - 1;
					break;
				case "N":
					dgDocument.CurrentPageIndex = dgDocument.CurrentPageIndex + 1;
					break;
				case "L":
					dgDocument.CurrentPageIndex = LastPage(dgDocument);
					break;
			}
			BindData();
		}
		
		private void cboJumpToPage_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The selected value is already the zero-based page index, so either jump list can
			// share this handler.
			dgDocument.CurrentPageIndex = int.Parse(((DropDownList)sender).SelectedItem.Value);
			BindData();
		}
		
		/// <summary>
		/// The total comes from lblRecordCount, which holds the count from the last successful
		/// bind. The page count is recomputed for the new size, and the index moves to the last
		/// page if it now lies beyond. For example, 41 rows on index 4 at size 10 switched to 25
		/// gives 2 pages, so the index becomes 1.
		/// </summary>
		private void cboPageSize_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int nTotalCount = int.Parse(lblRecordCount.Text);
			dgDocument.PageSize = int.Parse(((DropDownList)sender).SelectedItem.Value);
			
			int nPageSizeRemainder = nTotalCount % dgDocument.PageSize;
			int nTotalPages = nTotalCount / dgDocument.PageSize;
			if (nPageSizeRemainder > 0)
				nTotalPages++;

			// With zero rows nTotalPages is 0, and the inner check keeps the index from being set
			// to -1.
			if (dgDocument.CurrentPageIndex >= nTotalPages)
				if (nTotalPages - 1 >= 0)
				dgDocument.CurrentPageIndex = nTotalPages - 1;

			BindData();
		}
		
		/// <summary>
		/// Adds an arrow image, up for ASC and down otherwise, after the header text of the first
		/// column whose SortExpression equals SortFieldName. It runs while the header row is
		/// data-bound.
		/// </summary>
		private void SetupDatagridSort(System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			int nColumnCount = dgDocument.Columns.Count;
			int i = 0;
			string sImageUrl = "";
			
			if (SortFieldName != string.Empty)
			{
				if (SortFieldDirection == "ASC")
				{
					sImageUrl = ResolveUrl("images/dgArrowU.png");
				}
				else
				{
					sImageUrl = ResolveUrl("images/dgArrowD.png");
				}

				for (i = 0; i <= nColumnCount - 1; i++)
				{
					if (dgDocument.Columns[i].SortExpression == SortFieldName)
					{
						e.Item.Cells[i].Controls.Add(new LiteralControl("&nbsp;<img src='" + sImageUrl + "'>"));
						break;
					}
				}
			}
		}
		
		/// <summary>
		/// Clicking the column already sorted flips its direction, and any other column starts at
		/// ASC. On the first sort SortFieldName is null, which differs from string.Empty, so the
		/// else branch sets ASC. The page index resets to 0 because the old page no longer matches
		/// the new order.
		/// </summary>
		protected void dgDocument_SortCommand(object source, System.Web.UI.WebControls.DataGridSortCommandEventArgs e)
		{
            if (SortFieldName != string.Empty)
			{
				if (SortFieldName == e.SortExpression)
				{
					if (SortFieldDirection == "ASC")
					{
						SortFieldDirection = "DESC";
					}
					else
					{
						SortFieldDirection = "ASC";
					}
				}
				else
				{
					SortFieldDirection = "ASC";
				}
    		}
			SortFieldName = e.SortExpression;
			dgDocument.CurrentPageIndex = 0;
			BindData();
		}
		
		/// <summary>
		/// Has the signature of a CustomValidator ServerValidate handler. A name that matches no
		/// user in this portal makes the argument invalid, and an empty box leaves args.IsValid as
		/// it came in.
		/// </summary>
		public void ValidateDataUser(object source, ServerValidateEventArgs args)
		{
			UserInfo oUser = null;
			if (txtUser.Text.Trim() != string.Empty)
			{
				oUser = UserController.GetUserByName(PortalId, txtUser.Text.Trim(), false);
				if (oUser == null)
				{
					args.IsValid = false;
    			    return;
				}
				else
				{
    				args.IsValid = true;
				}
			}
		}

		/// <summary>
		/// Parses each non-empty date box under the current thread culture and marks the matching
		/// data-type validator invalid on failure. It then calls Page.Validate, so callers can read
		/// Page.IsValid.
		/// </summary>
		private void ValidateData()
		{
			try
			{
				if (txtDateStart.Text.Trim() != string.Empty)
				{
					DateTime DateTime = DateTime.Parse(txtDateStart.Text);
				}
			}
			catch
			{
				valDateStartDataType.IsValid = false;
			}

			try
			{
				if (txtDateEnd.Text.Trim() != string.Empty)
				{
					DateTime DateTime = DateTime.Parse(txtDateEnd.Text);
				}
			}
			catch
			{
				valDateEndDataType.IsValid = false;
			}

			Page.Validate();
		}

		/// <summary>
		/// Every bind starts by showing the grid and navigation tables. When the filters are
		/// invalid it stops after that reset, without querying.
		/// </summary>
		protected void BindData()
		{
			lblDocument.Visible = false;
			dgDocument.Visible = true;
			tbNav1.Visible = true;
			tbNav2.Visible = true;

			ValidateData();
			if (Page.IsValid)
			{
				UserInfo oUser = null;
				// Int32.MinValue is passed when the user box is empty or the name matches no user
				// in this portal.
				int nUserId = Int32.MinValue;
				if (txtUser.Text.Trim() != string.Empty)
				{
					oUser = UserController.GetUserByName(PortalId, txtUser.Text.Trim(), false);
					if (oUser != null)
					{
						nUserId = oUser.UserID;
					}
				}

				MiveVioController oController = new MiveVioController();
				// The count is fetched first and stored in VirtualItemCount, so the clamping below
				// and the pager work from the new total.
				dgDocument.VirtualItemCount = oController.SelectCategoryStatsCount(nUserId, base.PortalId, (txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim())), (txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateEnd.Text.Trim())));

				if (dgDocument.VirtualItemCount > 0)
				{
					if (dgDocument.CurrentPageIndex > 0)
					{
						// An index past the end moves to the last page. For example, if records
						// drop from 41 to 20 at 10 per page while on page 4, the index becomes 1.
						if (dgDocument.CurrentPageIndex > LastPage(dgDocument))
						{
							dgDocument.CurrentPageIndex = LastPage(dgDocument);
						}
					}

                    // The page number goes to the controller one-based with the grid's page size.
                    // The sort is the field name, a space and the direction, for example a column
                    // expression followed by " DESC", or null if no header was clicked yet.
                    ArrayList arrDocumentStats = oController.SelectCategoryStatsPaging(nUserId, PortalId, txtDateStart.Text.Trim() == String.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim()), txtDateEnd.Text.Trim() == String.Empty ? DateTime.MinValue : DateTime.Parse(txtDateEnd.Text.Trim()), SortFieldName == null ? null : (SortFieldName + " " + SortFieldDirection), dgDocument.CurrentPageIndex + 1, dgDocument.PageSize);

					if (arrDocumentStats.Count > 0)
					{
						dgDocument.DataSource = arrDocumentStats;
						// CategoryID becomes the data key that the Details command reads through
						// DataKeys.
						dgDocument.DataKeyField = "CategoryID";
						dgDocument.DataBind();
						// The pager must be set up after DataBind, since both helpers read the
						// grid's final page index and total.
						SetupNavigationPager();
						SetupNavigationStatistics();
					}
					else
					{
						// A positive count whose requested page comes back empty shows the same
						// empty view as a zero count.
						lblDocument.Visible = true;
						dgDocument.Visible = false;
						tbNav1.Visible = false;
						tbNav2.Visible = false;
					}
				}
				else
				{
					lblDocument.Visible = true;
					dgDocument.Visible = false;
					tbNav1.Visible = false;
					tbNav2.Visible = false;
				}
			}
		}

		#region Optional Interfaces

		/// <summary>
		/// Builds three menu actions, all at Edit access: document statistics ("statsdoc"), folder
		/// statistics ("statsfol") and a back action to this tab's plain URL. When the request URL
		/// carries return parameters, the module id is added and those parameters are kept in the
		/// action URLs; otherwise they are plain NavigateURL links with "mid".
		/// </summary>
		public DotNetNuke.Entities.Modules.Actions.ModuleActionCollection ModuleActions
		{
			get
			{
				Hashtable oParameters = XSSecurity.GetReturnUrlParameters(Page.Request.Url);
				string sActionUrl = string.Empty;
				string sActionFolderUrl = string.Empty;
				if (oParameters != null)
				{
					// Hashtable.Add throws ArgumentException if the return parameters already
					// contain a "mid" key.
					oParameters.Add("mid", ModuleId);
					sActionUrl = XSSecurity.GetNavigateUrl(PortalSettings.ActiveTab.TabID, "statsdoc", oParameters);
					sActionFolderUrl = XSSecurity.GetNavigateUrl(PortalSettings.ActiveTab.TabID, "statsfol", oParameters);
				}
				else
				{
                    sActionUrl = DotNetNuke.Common.Globals.NavigateURL(PortalSettings.ActiveTab.TabID, "statsdoc", new String[]{"mid="+ModuleId.ToString()});
					sActionFolderUrl = DotNetNuke.Common.Globals.NavigateURL(PortalSettings.ActiveTab.TabID, "statsfol", new String[]{"mid="+ModuleId.ToString()} );
				}


				DotNetNuke.Entities.Modules.Actions.ModuleActionCollection oModuleActionCollection = new DotNetNuke.Entities.Modules.Actions.ModuleActionCollection();
				oModuleActionCollection.Add(this.GetNextActionID(), DotNetNuke.Services.Localization.Localization.GetString("actionStatsDoc.Text", this.LocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", sActionUrl, false, DotNetNuke.Security.SecurityAccessLevel.Edit, true, false);
				oModuleActionCollection.Add(this.GetNextActionID(), DotNetNuke.Services.Localization.Localization.GetString("actionStatsFol.Text", this.LocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", sActionFolderUrl, false, DotNetNuke.Security.SecurityAccessLevel.Edit, true, false);
				oModuleActionCollection.Add(this.GetNextActionID(), DotNetNuke.Services.Localization.Localization.GetString("actionBack.Text", this.LocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", DotNetNuke.Common.Globals.NavigateURL(TabId), false, DotNetNuke.Security.SecurityAccessLevel.Edit, true, false);
				return oModuleActionCollection;
			}
		}
		#endregion
	}
}
