/*
 * Shows per-document download statistics for a portal as a paged, sortable grid, filtered by
 * folder, user name and an optional date range. Page_Load runs SetupUI on every request and, on
 * the first request only, SetupUIFirstLoad followed by BindData. Each later filter, sort or paging
 * event changes the grid's page index, page size or the sort fields held in ViewState, then calls
 * BindData again. BindData validates the filters, asks the controller for the total count and then
 * for one page of rows, and refreshes both pager bars. A row's Details command opens a panel
 * listing that document's individual downloads under the same filters.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Text;
using System.Collections;

using DotNetNuke;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Entities.Users;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Security;
using DotNetNuke.Common;


namespace DalveTo.MiveVio
{
	/// <summary>
	///		MiveVio Statistics View
	/// </summary>
	public abstract class MiveVioStatsDoc : PortalModuleBase, IActionable
	{
		/// <summary>
		/// Server controls declared in the user-control markup; ASP.NET assigns each one to the
		/// protected field whose name matches its control ID.
		/// </summary>
		protected DataGrid dgDocument;
		protected ImageButton imgFirstTop;
		protected ImageButton imgPreviousTop;
		protected ImageButton imgNextTop;
		protected ImageButton imgLastTop;
		protected ImageButton imgPrevious;
		protected ImageButton imgNext;
		protected ImageButton imgLast;
		protected ImageButton imgFirst;
		protected Label lblPageCount;
		protected Label lblPageSize;
		protected DropDownList cboPageSize;
		protected Label lblTotalRecords;
		protected Label lblRecordCount;
		protected DropDownList cboJumpToPageTop;
		protected DropDownList cboJumpToPage;
		protected Label lblDocument;
		protected HtmlTable tbNav1;
		protected HtmlTable tbNav2;
		protected ImageButton cmdEdit;
		protected HyperLink lnkDownload;
		protected Label lblFolder;
		protected DropDownList cboFolder;
		protected Label lblDateStart;
		protected HtmlAnchor cmdDateStart;
		protected HtmlImage imgDateStart;
		protected TextBox txtDateStart;
		protected Label lblDateEnd;
		protected TextBox txtDateEnd;
		protected HtmlAnchor cmdDateEnd;
		protected HtmlImage imgDateEnd;
		protected CompareValidator valDateStartCompare;
		protected CompareValidator valDateStartDataType;
		protected CompareValidator valDateEndCompare;
		protected CompareValidator valDateEndDataType;
		protected Label lblMessage;
		protected LinkButton cmdViewStatistics;
		protected HtmlGenericControl divMiveVio;
		protected Label lblUser;
		protected TextBox txtUser;
		protected HtmlAnchor cmdUser;
		protected HtmlImage imgUser;
		protected CustomValidator valUser;
		protected Label lblDetFolderHierarchy;
		protected Label lblDetFolderHierarchyValue;
		protected Label lblDetDocumentName;
		protected Label lblDetDocumentNameValue;
		protected Label lblDetDocumentDownloads;
		protected HtmlTable tbDetails;
		protected Repeater repDetDocumentDownloads;
		protected Label lblDetTabName;
		protected Label lblDetTabNameValue;
		protected Label lblFilterOptions;
		protected Label lblDownloadDetails;
		protected HyperLink cmdBack;

		/// <summary>
		/// True until something stores a value, so SetupUIFirstLoad localizes the grid headers once
		/// and then records false in ViewState.
		/// </summary>
		protected bool LocalizeDataGrid
		{
			get 
			{
				return !(ViewState["LDG"] != null) || (bool) ViewState["LDG"];
			}
			set 
			{
				ViewState["LDG"] = value;
			}
		}

		/// <summary>
		/// Script markup that Page_PreRender registers; SetupUI rebuilds it on every request.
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

		#region Object Properties

		/// <summary>
		/// Backed by ViewState so the value survives postbacks; reads -1 when nothing has been
		/// stored.
		/// </summary>
		public int FolderOrCategoryID
		{
			get
			{
				if (ViewState["FCId"] != null) 
					return (int) ViewState["FCId"];
				else 
					return -1;
			}
			set 
			{
				ViewState["FCId"] = value;
			}
		}

		/// <summary>
		/// Reads false when nothing has been stored in ViewState.
		/// </summary>
		public bool IsFolderTree
		{
			get 
			{
				return ViewState["IsFT"] != null && (bool) ViewState["IsFT"];
			}
			set 
			{
				ViewState["IsFT"] = value;
			}
		}

		/// <summary>
		/// Reads false when nothing has been stored in ViewState.
		/// </summary>
		public bool IsFlatView
		{
			get 
			{
				return ViewState["IsFV"] != null && (bool) ViewState["IsFV"];
			}
			set 
			{
				ViewState["IsFV"] = value;
			}
		}

		/// <summary>
		/// Null until a column header is clicked; BindData then sends no sort expression to the
		/// controller.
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
		/// Defaults to "ASC" and is only ever set to "ASC" or "DESC" by dgDocument_SortCommand.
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
		/// Unlike the ViewState-backed properties, these flags last only for the current request
		/// and start false on every postback.
		/// </summary>
		private bool _bAllowDocumentAdd;
		private bool _bAllowDocumentEdit;
		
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

		/// <summary>
		/// Both default to true on every request, because they are not kept in ViewState.
		/// </summary>
		private bool _bDisplayDocumentDescription = true;
		private bool _bDisplayDocumentSize = true;
		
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
		/// Stored apart from dgDocument.CurrentPageIndex, which is what the paging handlers and
		/// BindData read and write.
		/// </summary>
		protected int CurrentPageIndex 
		{
			get 
			{
				if (ViewState["CPI"] != null) 
					return (int) ViewState["CPI"];
				else 
					return 0;
			}
			set 
			{
				ViewState["CPI"] = value; 
			}
		}
		
		#endregion
		
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			InitializeComponent();
			// InitializeComponent runs before base.OnInit so every event handler is attached
			// before Load fires.
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			//Registered Events during manual designer generated
			cmdViewStatistics.Click += new EventHandler(cmdViewStatistics_Click);
			cboPageSize.SelectedIndexChanged += new EventHandler(cboPageSize_SelectedIndexChanged);
			imgFirstTop.Command += new CommandEventHandler(imgNavigation_Command);
			imgPreviousTop.Command += new CommandEventHandler(imgNavigation_Command);
			cboJumpToPageTop.SelectedIndexChanged += new EventHandler(cboJumpToPage_SelectedIndexChanged);
			imgNextTop.Command += new CommandEventHandler(imgNavigation_Command);
			imgLastTop.Command += new CommandEventHandler(imgNavigation_Command);
			dgDocument.ItemCommand += new DataGridCommandEventHandler(dgDocument_ItemCommand);
			dgDocument.SortCommand += new DataGridSortCommandEventHandler(dgDocument_SortCommand);
			dgDocument.ItemDataBound += new DataGridItemEventHandler(dgDocument_ItemDataBound);
			imgFirst.Command += new CommandEventHandler(imgNavigation_Command);
			imgPrevious.Command += new CommandEventHandler(imgNavigation_Command);
			cboJumpToPage.SelectedIndexChanged += new EventHandler(cboJumpToPage_SelectedIndexChanged);
			imgNext.Command += new CommandEventHandler(imgNavigation_Command);
			imgLast.Command += new CommandEventHandler(imgNavigation_Command);
			Load += new EventHandler(Page_Load);
			PreRender += new EventHandler(Page_PreRender);
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			if (JavaScript != null)
			{
				// The fixed key "MiveVioStats" lets the page register this script once for this
				// control type; nothing is registered if no builder was assigned.
				Page.ClientScript.RegisterStartupScript(GetType(), "MiveVioStats", JavaScript.ToString());
			}
		}
		#endregion
	
		#region Events
		private void Page_Load(object sender, System.EventArgs e)
		{
			try 
			{
				// Runs on every request, postbacks included, because it restores the script, the
				// calendar links and the hidden details panel.
				SetupUI();
				
				if (! Page.IsPostBack) 
				{
					// Filling the dropdowns and localizing the grid happen only on the first
					// request; after that ViewState carries them, and refilling them would wipe
					// the user's selections.
					SetupUIFirstLoad();
					BindData();
				}
			}
			catch (Exception exc)
			{
				// Any failure while loading is handed to the platform's module-load exception
				// handling instead of escaping the page.
				Exceptions.ProcessModuleLoadException(this, exc);
			}			
		}
		#endregion

		#region Event Handlers

		private void cmdViewStatistics_Click(object sender, EventArgs e)
		{
			// Re-queries with the current filters; the grid's current page index is kept, and
			// BindData clamps it if the result now has fewer pages.
			BindData();	
		}

		private void SetupUIFirstLoad()
		{
			lblDocument.Visible = false;
			lblDocument.Text = Localization.GetString("lblDocument.Text", this.LocalResourceFile);
			if (LocalizeDataGrid)
			{
				// The first column gets a footer text before the grid headers and footers are
				// localized from the resource file.
				dgDocument.Columns[0].FooterText = ".";
				DataGrid tmpDataGrid = dgDocument;
				Localization.LocalizeDataGrid(ref tmpDataGrid, this.LocalResourceFile);
				LocalizeDataGrid = false;
			}
			lblPageSize.Text = Localization.GetString("lblPageSize.Text", this.LocalResourceFile);
			lblTotalRecords.Text = Localization.GetString("lblTotalRecords.Text", this.LocalResourceFile);
			string sImageUrl = "";
			string sImageAlt = "";

			sImageUrl = Localization.GetString("imgFirst.ImageUrlOff", this.LocalResourceFile);
			sImageAlt = Localization.GetString("imgFirst.Text", this.LocalResourceFile);
			imgFirst.ImageUrl = sImageUrl;
			imgFirst.ToolTip = sImageAlt;
			// Only the First buttons get this script handler at first load; SetupNavigationPager
			// later removes it or replaces it with "return false;".
			imgFirst.Attributes.Add("onclick", "processRequest('');");
			imgFirstTop.ImageUrl = sImageUrl;
			imgFirstTop.ToolTip = sImageAlt;
			imgFirstTop.Attributes.Add("onclick", "processRequest('');");
			sImageUrl = Localization.GetString("imgLast.ImageUrlOff", this.LocalResourceFile);
			sImageAlt = Localization.GetString("imgLast.Text", this.LocalResourceFile);
			imgLast.ImageUrl = sImageUrl;
			imgLast.ToolTip = sImageAlt;
			imgLastTop.ImageUrl = sImageUrl;
			imgLastTop.ToolTip = sImageAlt;
			sImageUrl = Localization.GetString("imgNext.ImageUrlOff", this.LocalResourceFile);
			sImageAlt = Localization.GetString("imgNext.Text", this.LocalResourceFile);
			imgNext.ImageUrl = sImageUrl;
			imgNext.ToolTip = sImageAlt;
			imgNextTop.ImageUrl = sImageUrl;
			imgNextTop.ToolTip = sImageAlt;
			sImageUrl = Localization.GetString("imgPrevious.ImageUrlOff", this.LocalResourceFile);
			sImageAlt = Localization.GetString("imgPrevious.Text", this.LocalResourceFile);
			imgPrevious.ImageUrl = sImageUrl;
			imgPrevious.ToolTip = sImageAlt;
			imgPreviousTop.ImageUrl = sImageUrl;
			imgPreviousTop.ToolTip = sImageAlt;

			#region Get Folders
			// Get the default folders.
			DalveTo.MiveVio.MiveVioController oMiveVioController = new DalveTo.MiveVio.MiveVioController();
			// Indents each folder name with one "... " for every level below the first. For
			// example, FolderLevel 3 runs the loop for x = 1 and 2 and gives "... ... Name", while
			// level 1 or lower adds nothing.
			ArrayList arrFolders = oMiveVioController.SelectFolderAll(true, PortalId);
			ArrayList arrFolders1 = new ArrayList();
			DalveTo.MiveVio.MiveVioInfoFolder objMiveVioInfoFolder;
			string strPrefix;
			int x;
			foreach (object objFolder in arrFolders)
			{
				strPrefix = "";
				objMiveVioInfoFolder = (MiveVioInfoFolder)objFolder;
				for (x = 1; x < objMiveVioInfoFolder.FolderLevel; x++)
				{
					strPrefix = strPrefix + "... ";
				}
				// The prefixed name is written back onto the folder object, so the dropdown shows
				// the indented text.
				objMiveVioInfoFolder.FolderName = strPrefix + objMiveVioInfoFolder.FolderName;
				arrFolders1.Add(objMiveVioInfoFolder);
			}
			cboFolder.DataSource = arrFolders1;
			cboFolder.DataBind();
			// The first entry carries int.MinValue as its value, and BindData passes it to the
			// controller unchanged through int.Parse(cboFolder.SelectedValue).
			cboFolder.Items.Insert(0, new ListItem(Localization.GetString("cboFolder.Text", this.LocalResourceFile), int.MinValue.ToString()));
			#endregion Get Folders
			// Calendar images ALT tags
			imgDateStart.Src = Localization.GetString("imgDateStart.ImageUrl", this.LocalResourceFile);
			imgDateStart.Alt = Localization.GetString("imgDtateStart.AlternateText", this.LocalResourceFile);
			imgDateStart.Attributes.Add("title", imgDateStart.Alt);
			imgDateEnd.Src = Localization.GetString("imgDateEnd.ImageUrl", this.LocalResourceFile);
			imgDateEnd.Alt = Localization.GetString("imgDtateEnd.AlternateText", this.LocalResourceFile);
			imgDateEnd.Attributes.Add("title", imgDateEnd.Alt);

			// Code to invoke popup form
			imgUser.Src = Localization.GetString("imgUser.ImageUrl", this.LocalResourceFile);
			imgUser.Alt = Localization.GetString("imgUser.AlternateText", this.LocalResourceFile);
			string sCulture = System.Threading.Thread.CurrentThread.CurrentCulture.ToString();
			// The link opens the user picker popup at an absolute URL built by GetFullUrl. Its
			// query string carries the tab and portal ids, the resource file, the thread culture,
			// the module path and txtUser's client id.
			cmdUser.Attributes["href"] = "javascript:popUp3('" + this.GetFullUrl(ResolveUrl("/DesktopModules/MiveVio/Components/UserPicker/XSUserPickerPage.aspx?tabid=")) + TabId.ToString() + "&xspid=" + PortalId + "&xslrf=" + LocalResourceFile + "&xsl=" + sCulture + "&xsmcs=" + ModulePath + "&xsrccid=" + txtUser.ClientID + "', 'Statistics');";

			// When the current URL carries return parameters, Back goes to the page they describe;
			// otherwise it goes to the plain tab URL.
			Hashtable oReturnUrlParameters = XSSecurity.GetReturnUrlParameters(Page.Request.Url);
			string strBackURL = Globals.NavigateURL(TabId);
			if (oReturnUrlParameters != null) 
				strBackURL = XSSecurity.GetNavigateUrl(TabId, "", oReturnUrlParameters);
			cmdBack.NavigateUrl = strBackURL;		
		}

		public string GetFullUrl(string sRelativeUrl)  
		{
			HttpRequest oRequestUrl = HttpContext.Current.Request;
			Uri oFullUri = oRequestUrl.Url;
			string strHostPortPart = oFullUri.IsDefaultPort ? string.Empty : string.Format(":{0}" , oRequestUrl.Url.Port);
			// sRelativeUrl is concatenated into the format string itself, so it passes through
			// string.Format along with the four placeholders.
			return string.Format("{0}://{1}{2}{3}" + sRelativeUrl, 
				oFullUri.Scheme, 
				oFullUri.Host,
				strHostPortPart,
				oRequestUrl.ApplicationPath);
		}


		private void SetupUI()
		{
			StringBuilder oJavaScriptBuilder = new StringBuilder();
			// The script tag for xsutils.js is resolved against this control's own folder through
			// ResolveUrl.
			oJavaScriptBuilder.Append("<script language=\"javascript\" src=\"" + (ResolveUrl("JavaScripts/xsutils.js")) + "\" type=\"text/javascript\">");
			oJavaScriptBuilder.Append("</script>");
			this.JavaScript = oJavaScriptBuilder;

			// The calendar popups are wired to write into the start and end date text boxes.
			cmdDateStart.HRef=DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(txtDateStart);
			cmdDateEnd.HRef=DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(txtDateEnd);
			// Hidden on every request, so the details panel shows only during the postback in
			// which dgDocument_ItemCommand turns it back on.
			tbDetails.Visible = false;
		}
		
		private void dgDocument_ItemDataBound(object sender, DataGridItemEventArgs e)
		{
			// The header row gets the sort-direction arrow; data rows get their Details button
			// localized below.
			if (e.Item.ItemType == ListItemType.Header) 
			{
				DataGrid dgTemp = (DataGrid) sender;
				SetupDatagridSort(e);
			}
			//Localize tooltip
			if(e.Item.ItemType == ListItemType.Item||e.Item.ItemType == ListItemType.AlternatingItem||e.Item.ItemType == ListItemType.SelectedItem)
			{
				// The lookup is guarded because a row template might not contain a cmdDetails
				// control.
				if(e.Item.FindControl("cmdDetails") != null)
				{
					ImageButton img = (ImageButton)e.Item.FindControl("cmdDetails");
					img.ImageUrl = Localization.GetString("cmdDetails.ImageUrl", LocalResourceFile);
					img.ToolTip = Localization.GetString("cmdDetails.AlternateText", LocalResourceFile);
				}
			}
		}

		/// <summary>
		/// Matches on CommandArgument, not CommandName, so the Details button in the markup must
		/// carry "Details" as its argument.
		/// </summary>
		private void dgDocument_ItemCommand(object source, DataGridCommandEventArgs e)
		{
			//Handle the Command event for each row in the ItemTemplate.
			if (e.CommandArgument.ToString() == "Details")
			{
				tbDetails.Visible = true;
				
				// The filters are validated again here because this postback did not go through
				// BindData, and Page.IsValid can only be read after Page.Validate has run.
				ValidateData();
				if (Page.IsValid) 
				{
    				// The folder path and document name are copied from the bound text of the
    				// row's first two cells.
    				lblDetFolderHierarchyValue.Text = e.Item.Cells[0].Text;
					lblDetDocumentNameValue.Text = e.Item.Cells[1].Text;


					UserInfo oUser = null;
					int nUserId = int.MinValue;
					// A blank user name, or a name that matches no user in this portal, leaves
					// nUserId at int.MinValue.
					if (txtUser.Text.Trim() != string.Empty)
					{
						oUser = UserController.GetUserByName(PortalId, txtUser.Text.Trim(),false);
						if (oUser != null) 
							nUserId = oUser.UserID;
					}

					DalveTo.MiveVio.MiveVioController oMiveVioController = new DalveTo.MiveVio.MiveVioController();
					// The document id comes from DataKeys, which BindData fills by setting
					// DataKeyField to "DocumentID" before binding. Empty date boxes are sent as
					// DateTime.MinValue.
					ArrayList oDocumentStats = oMiveVioController.SelectDocumentStatsFK((int)dgDocument.DataKeys[e.Item.ItemIndex], 
															 nUserId, 
															 txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim()), 
															 txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateEnd.Text.Trim()));
				
					// With no download rows the repeater is hidden, while the document's folder
					// and name labels stay visible.
					if (oDocumentStats.Count > 0)
					{
						repDetDocumentDownloads.Visible = true;
						repDetDocumentDownloads.DataSource = oDocumentStats;
						repDetDocumentDownloads.DataBind();
					}
					else
						repDetDocumentDownloads.Visible = false;
				}
			}
		}

		#region HelperFunctions Datagrid Navigation
		/// <summary>
		/// Rounds the page count up. For example, 23 records at page size 10 give 23 / 10 + 1 = 3
		/// pages, 20 records give exactly 2, and 0 records give 0.
		/// </summary>
		private int TotalPages(DataGrid dg) 
			{
				if (dg.VirtualItemCount % dg.PageSize == 0) 
					return dg.VirtualItemCount / dg.PageSize;
				else 
					return dg.VirtualItemCount / dg.PageSize + 1;
			}

		/// <summary>
		/// Returns the zero-based index of the last page, one less than TotalPages. For example, 23
		/// records at page size 10 give 2, and 0 records give -1.
		/// </summary>
		private int LastPage(DataGrid dg) 
		{
			if (dg.VirtualItemCount % dg.PageSize == 0) 
				return dg.VirtualItemCount / dg.PageSize - 1;
			else 
				return dg.VirtualItemCount / dg.PageSize;
		}
		
		private void SetupNavigationStatistics()
		{
			lblRecordCount.Text = dgDocument.VirtualItemCount.ToString();
			// The resource text fills {0} with the one-based current page, or "0" when there are
			// no pages, and {1} with the total. For example, index 1 of 3 pages shows page 2 of 3.
			lblPageCount.Text = Localization.GetString("lblPageCount.Text", LocalResourceFile).Replace("{0}", TotalPages(dgDocument) == 0 ? "0" : (dgDocument.CurrentPageIndex + 1).ToString()).Replace("{1}", TotalPages(dgDocument).ToString());
			cboPageSize.Items.Clear();
			cboPageSize.Items.Add(new ListItem("10", "10"));
			cboPageSize.Items.Add(new ListItem("25", "25"));
			cboPageSize.Items.Add(new ListItem("50", "50"));
			cboPageSize.Items.Add(new ListItem("100", "100"));
			try 
			{
				// Setting SelectedValue throws when the grid's page size is not one of the four
				// listed values, and the empty catch keeps that from stopping the refresh.
				cboPageSize.SelectedValue = dgDocument.PageSize.ToString();
			}
			catch 
			{
				// Disable error to allow user to select that page size even though it doesn't exist in the dropdown list
			}
			cboJumpToPageTop.Items.Clear();
			cboJumpToPage.Items.Clear();
			// Both jump lists show one-based page numbers but store zero-based indexes, which
			// cboJumpToPage_SelectedIndexChanged copies straight into CurrentPageIndex.
			for (int i=0; i<TotalPages(dgDocument); i++) 
			{
				cboJumpToPageTop.Items.Add(new ListItem((i + 1).ToString(), i.ToString())); 
				cboJumpToPage.Items.Add(new ListItem((i + 1).ToString(), i.ToString())); 
			}
			cboJumpToPageTop.SelectedIndex = dgDocument.CurrentPageIndex;
			cboJumpToPage.SelectedIndex = dgDocument.CurrentPageIndex;
		}

		private void SetupNavigationPager()
		{
			string sImageUrl = "";

			// A button is enabled only when the records span more than one page. First and
			// Previous also need a page before the current one, and Next and Last need a page
			// after it. A disabled button shows its "Off" image and gets onclick "return false;"
			// so clicking it does not post back.
			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex > 0)
			{
				sImageUrl = Localization.GetString("imgFirst.ImageUrl", LocalResourceFile);
				imgFirst.Attributes.Remove("onclick");
				imgFirstTop.Attributes.Remove("onclick");
			}
			else 
			{
				sImageUrl = Localization.GetString("imgFirst.ImageUrlOff", LocalResourceFile);
				imgFirst.Attributes.Add("onclick", "return false;");
				imgFirstTop.Attributes.Add("onclick", "return false;");
			}
			imgFirst.ImageUrl = sImageUrl;
			imgFirstTop.ImageUrl = sImageUrl;			
			// Last and Next share the same test: the current index must be below LastPage.
			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPage(dgDocument)) 
			{
				sImageUrl = Localization.GetString("imgLast.ImageUrl", LocalResourceFile);
				imgLast.Attributes.Remove("onclick");
				imgLastTop.Attributes.Remove("onclick");
			}
			else 
			{
				sImageUrl = Localization.GetString("imgLast.ImageUrlOff", LocalResourceFile);
				imgLast.Attributes.Add("onclick", "return false;");
				imgLastTop.Attributes.Add("onclick", "return false;");
			}
			imgLast.ImageUrl = sImageUrl;
			imgLastTop.ImageUrl = sImageUrl;			
			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPage(dgDocument)) 
			{
				sImageUrl = Localization.GetString("imgNext.ImageUrl", LocalResourceFile);
				imgNext.Attributes.Remove("onclick");
				imgNextTop.Attributes.Remove("onclick");
			}
			else 
			{
				sImageUrl = Localization.GetString("imgNext.ImageUrlOff", LocalResourceFile);
				imgNext.Attributes.Add("onclick", "return false;");
				imgNextTop.Attributes.Add("onclick", "return false;");
			}
			imgNext.ImageUrl = sImageUrl;
			imgNextTop.ImageUrl = sImageUrl;			
			if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex >= 1) 
			{
				sImageUrl = Localization.GetString("imgPrevious.ImageUrl", LocalResourceFile);
				imgPrevious.Attributes.Remove("onclick");
				imgPreviousTop.Attributes.Remove("onclick");
			}
			else 
			{
				sImageUrl = Localization.GetString("imgPrevious.ImageUrlOff", LocalResourceFile);
				imgPrevious.Attributes.Add("onclick", "return false;");
				imgPreviousTop.Attributes.Add("onclick", "return false;");
			}
			imgPrevious.ImageUrl = sImageUrl;
			imgPreviousTop.ImageUrl = sImageUrl;			
		}
		
		protected void imgNavigation_Command(object sender, CommandEventArgs e) 
		{
			// The F, P, N and L command arguments come from the button markup. P and N step by
			// one, and L jumps to LastPage.
			switch (e.CommandArgument.ToString()) 
			{
				case "F":
					dgDocument.CurrentPageIndex = 0;
					break;
				case "P":
					dgDocument.CurrentPageIndex--;
					break;
				case "N":
					dgDocument.CurrentPageIndex++;
					break;
				case "L":
					dgDocument.CurrentPageIndex = LastPage(dgDocument);
					break;
			}
			BindData();
		}
		
		private void cboJumpToPage_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The selected item's value is the zero-based page index set up in
			// SetupNavigationStatistics.
			dgDocument.CurrentPageIndex = int.Parse(((DropDownList) sender).SelectedItem.Value);
			BindData();
		}
		
		private void cboPageSize_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The total record count is read back from the label that SetupNavigationStatistics
			// filled on the last bind.
			int nCount = int.Parse(lblRecordCount.Text);
			dgDocument.PageSize = int.Parse(((DropDownList) sender).SelectedItem.Value);
			int nModulo = nCount % dgDocument.PageSize;
			int nPages = nCount / dgDocument.PageSize;
			if (nModulo > 0) 
				nPages++;
			// Clamps the page index when the new size leaves fewer pages. For example, 23 records
			// moving to page size 25 give one page, so index 2 becomes 0. With 0 records nPages is
			// 0 and the index is left alone.
			if (dgDocument.CurrentPageIndex >= nPages && (nPages - 1) >= 0) 
				dgDocument.CurrentPageIndex = nPages - 1;
			BindData();
		}

		private void SetupDatagridSort(DataGridItemEventArgs e) {
			int numColumns = dgDocument.Columns.Count;
			int i;

			string imgDir = "";
			// SortFieldName reads null when unset, and null is not equal to string.Empty, so this
			// block also runs before any sort is chosen.
			if (SortFieldName != string.Empty) 
			{
				if (SortFieldDirection == "ASC") 
					imgDir = ResolveUrl("images/dgArrowU.png");
				else 
					imgDir = ResolveUrl("images/dgArrowD.png");
				// look at each column to find the one that is currently being sorted
				for (i = 0; i <= numColumns - 1; i++) 
				{
					// if the current column matches the SortColumn, append an image
					if (dgDocument.Columns[i].SortExpression == SortFieldName) 
					{
						// The arrow image is added only to the first column whose SortExpression
						// matches, and the method then returns.
						e.Item.Cells[i].Controls.Add(new LiteralControl("&nbsp;<img src='" + imgDir + "'>"));
						return;
					}
				}
			}
		}

		protected void dgDocument_SortCommand(object source, DataGridSortCommandEventArgs e)
		{
			
			//if SortFieldName exists and equal to the new sort field, toggle the sorting direction
			//else set the sorting direction to "ASC"
			if (SortFieldName != string.Empty) 
			{
				if ( SortFieldName == e.SortExpression ) 
				{
					//Existing FieldName selected
					//Sort order indicated by the sort direction
					if (SortFieldDirection == "ASC") 
						SortFieldDirection = "DESC";
					else 
						SortFieldDirection = "ASC";
				}
				else 
				{
					//New FieldName selected
					//Always sort ASC
					SortFieldDirection = "ASC";
				}
			}
			//Assign new Sort Field Name
			SortFieldName = e.SortExpression;
			
			//Reset current pageindex
			dgDocument.CurrentPageIndex = 0;

			BindData();
		}

		/// <summary>
		/// Has the ServerValidate handler signature for the user CustomValidator. A blank name
		/// leaves args.IsValid unchanged, and a name with no matching user in the portal makes it
		/// false.
		/// </summary>
		public void ValidateDataUser(object source, ServerValidateEventArgs args) 
		{
			UserInfo oUser = null;
			if (txtUser.Text.Trim() != string.Empty) 
			{
				oUser = UserController.GetUserByName(PortalId, txtUser.Text.Trim(),false);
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
		/// A start or end date that DateTime.Parse rejects marks its data-type validator invalid.
		/// </summary>
		private void ValidateData() 
		{
			if (txtDateStart.Text.Trim() != string.Empty) 
			{
				try 
				{
					DateTime dtSampleDate = DateTime.Parse(txtDateStart.Text);
				}
				catch 
				{
					valDateStartDataType.IsValid = false;
				}
			}

			if (txtDateEnd.Text.Trim() != string.Empty) 
			{
				try 
				{
					DateTime dtSampleDate = DateTime.Parse(txtDateEnd.Text);
				}
				catch 
				{
					valDateEndDataType.IsValid = false;
				}
			}
			// Page.Validate must run before Page.IsValid is read, and both BindData and
			// dgDocument_ItemCommand read it right after this call.
			Page.Validate();
		}

		protected void BindData()
		{
			// The grid and both pager tables are shown by default, then hidden below when
			// validation passes but no rows come back.
			lblDocument.Visible = false;
			dgDocument.Visible = true;
			tbNav1.Visible = true;
			tbNav2.Visible = true;

			ValidateData();
			if (Page.IsValid) 
			{

				UserInfo oUser = null;
				int nUserId = int.MinValue;
				if (txtUser.Text.Trim() != string.Empty) 
				{
					oUser = UserController.GetUserByName(PortalId, txtUser.Text.Trim(),false);
					if (oUser != null) 
						nUserId = oUser.UserID;
				}

				DalveTo.MiveVio.MiveVioController oMiveVioController = new DalveTo.MiveVio.MiveVioController();
				// The total from the count query becomes VirtualItemCount, which drives
				// TotalPages, LastPage and the pager state, because the grid is bound to only one
				// page of rows.
				dgDocument.VirtualItemCount = oMiveVioController.SelectDocumentStatsCount(int.Parse(cboFolder.SelectedValue),
																							 nUserId, 
																							 PortalId, 
															 txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim()), 
															 txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateEnd.Text.Trim()));
		    
				if (dgDocument.VirtualItemCount > 0) 
				{
					// Pulls the index back to the last page when the new total is smaller. For
					// example, index 4 with 23 records at page size 10 becomes 2.
					if (dgDocument.CurrentPageIndex > 0)
					{
						if (dgDocument.CurrentPageIndex > LastPage(dgDocument))
							dgDocument.CurrentPageIndex = LastPage(dgDocument);
					}

					// The paging query takes a one-based page number, hence CurrentPageIndex + 1.
					// The sort is passed as a single string such as "FieldName DESC", or null when
					// no column has been chosen.
					ArrayList oDocuments = oMiveVioController.SelectDocumentStatsPaging(int.Parse(cboFolder.SelectedValue), 
																								nUserId, 
																								PortalId, 
																								 txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim()), 
																								 txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateEnd.Text.Trim()), 
																								SortFieldName != null ? SortFieldName + " " + SortFieldDirection : null, 
																								dgDocument.CurrentPageIndex + 1, 
																								dgDocument.PageSize);
					
					if (oDocuments.Count > 0) 
					{
						dgDocument.DataSource = oDocuments;
						// DataKeyField must be set before DataBind so dgDocument_ItemCommand can
						// later read each row's document id from DataKeys.
						dgDocument.DataKeyField = "DocumentID";
						dgDocument.DataBind();
						
						// Both pager refreshes run only after a successful bind, because they read
						// the grid's current page index and VirtualItemCount.
						SetupNavigationPager();
						SetupNavigationStatistics();
					}
					else 
					{
						// A count above zero can still return an empty page, and that case gets
						// the same "no documents" display as a zero count.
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
		#endregion
		#endregion

		#region Optional Interfaces
		/// <summary>
		/// Builds the module's menu actions, two statistics views and a Back link, each needing
		/// Edit access.
		/// </summary>
		public ModuleActionCollection ModuleActions 
		{
			get 
			{
				ModuleActionCollection oActions = new ModuleActionCollection();
				
				Hashtable oReturnUrlParameters = XSSecurity.GetReturnUrlParameters(Page.Request.Url);
				string strNavigateUrl = string.Empty;
				string strStatsCatURL = string.Empty;
					
				if (oReturnUrlParameters != null) 
				{
					// The module id is added to the parsed return parameters so the statistics
					// pages receive it along with them.
					oReturnUrlParameters.Add("mid", ModuleId);
					strNavigateUrl = XSSecurity.GetNavigateUrl(PortalSettings.ActiveTab.TabID, "statsfol", oReturnUrlParameters);
					strStatsCatURL = XSSecurity.GetNavigateUrl(PortalSettings.ActiveTab.TabID, "statscat", oReturnUrlParameters);
				}
				else 
				{
					strNavigateUrl = Globals.NavigateURL(PortalSettings.ActiveTab.TabID, "statsfol", "mid="+ModuleId.ToString());
					strStatsCatURL = Globals.NavigateURL(PortalSettings.ActiveTab.TabID, "statscat", "mid="+ModuleId.ToString());
				}
				// The "statsfol" and "statscat" control keys pick which statistics view each
				// action opens.
				oActions.Add(GetNextActionID(), Localization.GetString("actionStatsFol.Text", this.LocalResourceFile), ModuleActionType.AddContent, "", "", strNavigateUrl, false, SecurityAccessLevel.Edit, true, false);
				oActions.Add(GetNextActionID(), Localization.GetString("actionStatsCat.Text", this.LocalResourceFile), ModuleActionType.AddContent, "", "", strStatsCatURL, false, SecurityAccessLevel.Edit, true, false);

				oActions.Add(GetNextActionID(), Localization.GetString("actionBack.Text", this.LocalResourceFile), ModuleActionType.AddContent, "", "", Globals.NavigateURL(TabId), false, SecurityAccessLevel.Edit, true, false);

				return oActions;
			} 
		}
		#endregion Optional Interfaces
	}
}
