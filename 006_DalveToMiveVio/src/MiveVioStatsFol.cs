/*
 * Shows a paged, sortable grid of folder statistics for the portal, filtered by an optional user
 * name and date range, plus a details panel listing one folder's statistics rows. Page_Load always
 * runs SetupUI; on the first request it also localizes labels and pager images and calls BindData.
 * After that, only the view button, the pager buttons, the page-jump and page-size lists and
 * column sorting call BindData, each after changing the grid's page index, page size or sort
 * state. BindData validates the filter, asks MiveVioController for the total count, clamps the
 * page index, fetches one page and refreshes the pager. Sort field and direction live in ViewState
 * across postbacks, and the grid's DataKeys hold FolderID, which the Details command uses to query
 * the repeater's rows.
 */
namespace DalveTo.MiveVio {
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using DotNetNuke;
	using DotNetNuke.Common.Utilities;
	using DotNetNuke.Services.Localization;
	using DotNetNuke.Services.Exceptions;
	using DotNetNuke.Security;
	using DotNetNuke.Security.Permissions;
	using DotNetNuke.Entities.Modules;
	using DotNetNuke.Entities.Modules.Actions;
	using DotNetNuke.Entities.Users;
	using DotNetNuke.Common;
	using DotNetNuke.Entities.Tabs;
	using DotNetNuke.UI.WebControls;
	using System.Text;
	using System.Threading;
	using System.Collections;
	using Microsoft.ApplicationBlocks.Data;

	/// <summary>
	/// Derives from PortalModuleBase for LocalResourceFile, PortalId, TabId and ModuleId, and
	/// implements IActionable so that ModuleActions supplies the module's menu entries.
	/// </summary>
	public abstract class MiveVioStatsFol : PortalModuleBase, IActionable {

		/// <summary>
		/// ASP.NET fills these protected fields from the markup controls with matching IDs, so
		/// renaming one on only one side leaves it null at run time.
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
		protected Label lblDetDocumentDownloads;
		protected HtmlTable tbDetails;
		protected Repeater repDetDocumentDownloads;
		protected Label lblDetTabName;
		protected Label lblDetTabNameValue;
		protected Label lblFilterOptions;
		protected HyperLink cmdBack;
		protected Label lblDetFolderViews;
		protected Label lblFolderViews;

		// Properties
		protected bool LocalizeDataGrid {
			// A missing ViewState entry counts as true, so the grid's column texts get localized
			// on the first request; SetupUIFirstLoad then stores false.
			get {return (ViewState["LDG"] == null || (bool) ViewState["LDG"]);}
			set {ViewState["LDG"] = value;}
		}
		/// <summary>
		/// SetupUI rebuilds this on every request and Page_PreRender emits it, so it holds only
		/// what was added during the current request.
		/// </summary>
		protected StringBuilder JavaScript {
			get { 
				return _oJavaScript; 
			} set { 
				_oJavaScript = value; 
			} 
		}
		public int FolderOrCategoryID {
			// Returns -1 when nothing has been stored.
			get {return (ViewState["FCId"] == null)? -1 : (int) ViewState["FCId"];}
			set {ViewState["FCId"] = value;}
		}
		public bool IsFolderTree {
			get {return (ViewState["IsFT"] != null && (bool) ViewState["IsFT"]);}
			set {ViewState["IsFT"] = value;}
		}
		public bool IsFlatView {
			get {return (ViewState["IsFV"] != null && (bool) ViewState["IsFV"]);}
			set {ViewState["IsFV"] = value;}
		}
		/// <summary>
		/// Null means no sort has been chosen, and BindData then passes null as the sort clause.
		/// </summary>
		private string SortFieldName {
			get {return (ViewState["SFN"] == null)? null : ViewState["SFN"].ToString();}
			set {ViewState["SFN"] = value;}
		}
		private string SortFieldDirection {
			// Defaults to "ASC". BindData joins SortFieldName, a space and this value into the
			// sort clause it passes to SelectFolderStatsPaging.
			get {return (ViewState["SFD"] == null)? "ASC" : ViewState["SFD"].ToString();}
			set {ViewState["SFD"] = value;}
		}
		/// <summary>
		/// These four flags are plain fields rather than ViewState, so on each request they return
		/// to their initializers (false, false, true, true) unless set again.
		/// </summary>
		protected bool AllowDocumentAdd {
			get {return _bAllowDocumentAdd;}
			set {_bAllowDocumentAdd = value;}
		}
		protected bool AllowDocumentEdit {
			get {return _bAllowDocumentEdit;}
			set {_bAllowDocumentEdit = value;}
		}
		public bool DisplayDocumentDescription {
			get {return _bDisplayDocumentDescription;}
			set {_bDisplayDocumentDescription = value;}
		}
		public bool DisplayDocumentSize {
			get {return _bDisplayDocumentSize;}
			set {_bDisplayDocumentSize = value;}
		}
		protected int CurrentPageIndex {
			// Defaults to 0 when absent and is stored apart from dgDocument.CurrentPageIndex,
			// which the paging handlers change.
			get {return (ViewState["CPI"] == null)? 0 : (int) ViewState["CPI"];}
			set {ViewState["CPI"] = value;}
		}
		StringBuilder _oJavaScript;
		bool _bAllowDocumentAdd = false;
		bool _bAllowDocumentEdit = false;
		bool _bDisplayDocumentDescription = true;
		bool _bDisplayDocumentSize = true;


		//---------------
		// SECTION: Page Events

		override protected void OnInit(EventArgs e) {
			// InitializeComponent runs in OnInit so that the Load and PreRender handlers and the
			// control event handlers are attached before load and postback events are raised.
			InitializeComponent();
			base.OnInit(e);
		}
		//---------------
		// SECTION: Control Events

		private void InitializeComponent() {
			this.cmdViewStatistics.Click += new EventHandler(this.cmdViewStatistics_Click);
			this.cboPageSize.SelectedIndexChanged += new EventHandler(cboPageSize_SelectedIndexChanged);
			this.imgFirstTop.Command += new CommandEventHandler(imgNavigation_Command);
			this.imgPreviousTop.Command += new CommandEventHandler(imgNavigation_Command);
			this.cboJumpToPageTop.SelectedIndexChanged += new EventHandler(this.cboJumpToPage_SelectedIndexChanged);
			this.imgNextTop.Command += new CommandEventHandler(imgNavigation_Command);
			this.imgLastTop.Command += new CommandEventHandler(imgNavigation_Command);
			this.dgDocument.ItemCommand += new DataGridCommandEventHandler(this.dgDocument_ItemCommand);
			this.dgDocument.SortCommand += new System.Web.UI.WebControls.DataGridSortCommandEventHandler(dgDocument_SortCommand);
			this.dgDocument.ItemDataBound += new DataGridItemEventHandler(dgDocument_ItemDataBound);
			this.imgFirst.Command += new CommandEventHandler(imgNavigation_Command);
			this.imgPrevious.Command += new CommandEventHandler(imgNavigation_Command);
			this.cboJumpToPage.SelectedIndexChanged += new EventHandler(this.cboJumpToPage_SelectedIndexChanged);
			this.imgNext.Command += new CommandEventHandler(imgNavigation_Command);
			this.imgLast.Command += new CommandEventHandler(imgNavigation_Command);
			this.Load += new EventHandler(Page_Load);
			this.PreRender += new EventHandler(this.Page_PreRender);
		}
		private void Page_PreRender(object sender, EventArgs e) {
			// The block is registered under a fixed type and key, so the page writes it only once
			// even if registration repeats.
			if (JavaScript != null) Page.ClientScript.RegisterStartupScript(this.GetType(), "MiveVioStatsFol", JavaScript.ToString());
		}
		private void Page_Load(object sender, EventArgs e) {
			try {
				// SetupUI runs on postbacks too, because it rebuilds the script block, resets the
				// calendar links and hides the details table.
				SetupUI();
				if (!Page.IsPostBack) {
					// This runs only on the first request. On postbacks the grid and labels come
					// back from view state, and the event handlers decide whether to rebind.
					SetupUIFirstLoad();
					BindData();
				}
			} catch (Exception exc) {
				// Any exception during load goes to the portal's module-load exception handler and
				// does not propagate.
				Exceptions.ProcessModuleLoadException(this, exc);
			}
		}
		private void cmdViewStatistics_Click(object sender, System.EventArgs e) {
			BindData();
		}

		//---------------
		// SECTION: Private Methods

		private void SetupUIFirstLoad() {
			// The no-data label starts hidden, and BindData shows it when the count or the page
			// comes back empty.
			this.lblDocument.Visible = false;

			this.lblDocument.Text = Localization.GetString("lblDocument.Text", this.LocalResourceFile);
			
			if (LocalizeDataGrid) {
				this.dgDocument.Columns[0].FooterText = ".";
				DataGrid __oDg = this.dgDocument;
				// LocalizeDataGrid takes the grid by ref, which is why a local variable is passed.
				// It replaces the column texts from the local resource file.
				Localization.LocalizeDataGrid(ref __oDg, this.LocalResourceFile);
				this.LocalizeDataGrid = false;
			}
			this.lblPageSize.Text = Localization.GetString("lblPageSize.Text", this.LocalResourceFile);
			this.lblTotalRecords.Text = Localization.GetString("lblTotalRecords.Text", this.LocalResourceFile);
	
			string __sImageUrl = "";
			string __sTooltip = "";

			// Pager images start with their ImageUrlOff variants, and SetupNavigationPager swaps
			// in the enabled images once BindData knows the page count.
			__sImageUrl = Localization.GetString("imgFirst.ImageUrlOff", this.LocalResourceFile); 
			__sTooltip = Localization.GetString("imgFirst.Text", this.LocalResourceFile);
			this.imgFirst.ImageUrl = __sImageUrl;
			this.imgFirst.ToolTip = __sTooltip;
			// Only the First buttons get this client handler here. SetupNavigationPager later
			// overwrites or removes the onclick attribute on all eight pager buttons.
			this.imgFirst.Attributes.Add("onclick","processRequest('');");	
			this.imgFirstTop.ImageUrl = __sImageUrl;
			this.imgFirstTop.ToolTip = __sTooltip;	
			this.imgFirstTop.Attributes.Add("onclick","processRequest('');");	

			__sImageUrl = Localization.GetString("imgLast.ImageUrlOff", this.LocalResourceFile); 
			__sTooltip = Localization.GetString("imgLast.Text", this.LocalResourceFile);
			this.imgLast.ImageUrl = __sImageUrl;
			this.imgLast.ToolTip = __sTooltip;
			this.imgLastTop.ImageUrl = __sImageUrl;
			this.imgLastTop.ToolTip = __sTooltip;

			__sImageUrl = Localization.GetString("imgNext.ImageUrlOff", this.LocalResourceFile); 
			__sTooltip = Localization.GetString("imgNext.Text", this.LocalResourceFile);
			this.imgNext.ImageUrl = __sImageUrl;
			this.imgNext.ToolTip = __sTooltip;
			this.imgNextTop.ImageUrl = __sImageUrl;
			this.imgNextTop.ToolTip = __sTooltip;

			__sImageUrl = Localization.GetString("imgPrevious.ImageUrlOff", this.LocalResourceFile); 
			__sTooltip = Localization.GetString("imgPrevious.Text", this.LocalResourceFile);
			this.imgPrevious.ImageUrl = __sImageUrl;
			this.imgPrevious.ToolTip = __sTooltip;
			this.imgPreviousTop.ImageUrl = __sImageUrl;
			this.imgPreviousTop.ToolTip = __sTooltip;

			//imgDateStart and imgDateEnd
			this.imgDateStart.Src = Localization.GetString("imgDateStart.ImageUrl", this.LocalResourceFile);
			this.imgDateStart.Alt = Localization.GetString("imgDtateStart.AlternateText", this.LocalResourceFile);
			this.imgDateStart.Attributes.Add("title", this.imgDateStart.Alt);
			this.imgDateEnd.Src = Localization.GetString("imgDateEnd.ImageUrl", this.LocalResourceFile);
			this.imgDateEnd.Alt = Localization.GetString("imgDtateEnd.AlternateText", this.LocalResourceFile);
			this.imgDateEnd.Attributes.Add("title", this.imgDateEnd.Alt);
			this.imgUser.Src = Localization.GetString("imgUser.ImageUrl", this.LocalResourceFile);
			this.imgUser.Alt = Localization.GetString("imgUser.AlternateText", this.LocalResourceFile);
		
			//Setup cmdUser
			String __sLanguage = Thread.CurrentThread.CurrentCulture.ToString();
			// The popup URL is made absolute by GetFullUrl and carries the tab, the portal, the
			// local resource file, the current thread culture name (such as en-US), the module
			// path and the client ID of txtUser.
			this.cmdUser.Attributes.Add("href", "javascript:popUp3('" + GetFullUrl(this.ResolveUrl("/DesktopModules/MiveVio/Components/UserPicker/XSUserPickerPage.aspx?tabid=")) + this.TabId.ToString() + "&xspid=" + this.PortalId + "&xslrf=" + this.LocalResourceFile + "&xsl=" + __sLanguage + "&xsmcs=" +  this.ModulePath + "&xsrccid=" + this.txtUser.ClientID + "', 'Statistics');");
			// If the request URL carries return-URL parameters, the back link is built from them
			// through XSSecurity; otherwise it points at the current tab.
			Hashtable oParams = XSSecurity.GetReturnUrlParameters(Page.Request.Url);
			string sBackURL = Globals.NavigateURL(this.TabId);
			if (oParams != null) {
				sBackURL = XSSecurity.GetNavigateUrl(this.TabId, "", oParams);
			}
			this.cmdBack.NavigateUrl = sBackURL;
		}
		/// <summary>
		/// Prefixes the given path with the request's scheme, host, port (only when not the
		/// default) and application path.
		/// </summary>
		public string GetFullUrl(string sRelativeUrl) {
			string rel = sRelativeUrl;
			HttpRequest request = System.Web.HttpContext.Current.Request;
			Uri url = request.Url;
			string port = url.IsDefaultPort ? string.Empty : string.Format(":{0}", request.Url.Port);

			return string.Format("{0}://{1}{2}{3}" + rel, url.Scheme, url.Host, port, request.ApplicationPath);			
		}
        private void SetupUI() {
			StringBuilder sb = new StringBuilder();			
			// The script tag loads xsutils.js, resolved relative to this control's folder.
			sb.Append("<script language=\"javascript\" src=\"" + this.ResolveUrl("JavaScripts/xsutils.js") +"\" type=\"text/javascript\"></script>");
			this.JavaScript = sb;

			//Setup cmdDateStart
			this.cmdDateStart.HRef = DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(this.txtDateStart);
			// Both calendar anchors, this one and cmdDateStart above, get the portal's
			// popup-calendar script bound to their own text box on every request.
			this.cmdDateEnd.HRef = DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(this.txtDateEnd);
			
			// The details table is hidden on every load. dgDocument_ItemCommand runs after Load
			// and shows it again only on the postback that asked for details.
			this.tbDetails.Visible = false;
		}
		private void dgDocument_ItemDataBound(object sender, DataGridItemEventArgs e) {
			// Only the header row gets the sort arrow.
			if (e.Item.ItemType == ListItemType.Header) {
				DataGrid dg = (DataGrid)sender;
				SetupDatagridSort(e);
			}
			if ((e.Item.ItemType == ListItemType.Item) || (e.Item.ItemType == ListItemType.AlternatingItem) || (e.Item.ItemType == ListItemType.SelectedItem)) {
				// Rows without a cmdDetails control are left unchanged.
				if (e.Item.FindControl("cmdDetails") != null) {
					ImageButton __oImageButton = (ImageButton) e.Item.FindControl("cmdDetails");
					__oImageButton.ImageUrl = Localization.GetString("cmdDetails.ImageUrl", this.LocalResourceFile);
					__oImageButton.ToolTip = Localization.GetString("cmdDetails.AlternateText", this.LocalResourceFile);
				}
			}
		}
		private void dgDocument_ItemCommand(object source, DataGridCommandEventArgs e) {
			
			// Only a CommandArgument of "Details" is handled; any other row command does nothing.
			if (e.CommandArgument.ToString()== "Details") {
				this.tbDetails.Visible = true;
				// The filters are validated again because the details query reuses the same user
				// and date boxes as the grid.
				ValidateData();
				// The first cell's text, the folder hierarchy as rendered in the grid, is copied
				// into the details label.
				if (Page.IsValid) {
					//Setup labels
					this.lblDetFolderHierarchyValue.Text = e.Item.Cells[0].Text;

					//Download log
					//Search for stats by user
					UserInfo __oUser = null;
					// Int32.MinValue means no user filter. It is also the value that remains when
					// the typed name matches no user.
					int __iUserId = Int32.MinValue;

                    if (txtUser.Text.Trim() != string.Empty)
                    {
                        __oUser = UserController.GetUserByName(PortalId, txtUser.Text.Trim(), false);
                        if (__oUser != null)
                        {
                            __iUserId = __oUser.UserID;
                        }
                    }

					MiveVioController __oDocumentLibraryController = new MiveVioController();
					// DataKeys hold FolderID because BindData sets it as DataKeyField. Blank date
					// boxes become DateTime.MinValue.
					ArrayList __oArrayList = __oDocumentLibraryController.SelectFolderStatsFK((int) this.dgDocument.DataKeys[e.Item.ItemIndex], __iUserId, (this.txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim())), (this.txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(this.txtDateEnd.Text.Trim())));

					// When the result is empty, the repeater is hidden, so the panel shows no
					// download rows.
					if (__oArrayList.Count > 0) {
						this.repDetDocumentDownloads.Visible = true;
						this.repDetDocumentDownloads.DataSource = __oArrayList;
						this.repDetDocumentDownloads.DataBind();
					}
					else {				
						this.repDetDocumentDownloads.Visible = false;
					}
				}
			}
		}
		/// <summary>
		/// Returns items divided by page size, rounded up: 25 items at 10 per page gives 3, 30
		/// gives 3, and 0 gives 0.
		/// </summary>
		private int TotalPages(DataGrid dg) {
			if ((dg.VirtualItemCount % dg.PageSize) == 0) {
				return dg.VirtualItemCount / dg.PageSize;
			}
			else {
				return (dg.VirtualItemCount / dg.PageSize) + 1;
			}
		}
		/// <summary>
		/// Returns the zero-based index of the last page, which is TotalPages minus one: 25 items
		/// at 10 per page gives 2, and 0 items gives -1.
		/// </summary>
		private int LastPage(DataGrid dg) {
			if ((dg.VirtualItemCount % dg.PageSize) == 0) {
				return (dg.VirtualItemCount / dg.PageSize) - 1;
			}
			else {
				return (dg.VirtualItemCount / dg.PageSize);
			}
		}
		private void SetupNavigationStatistics() {
			this.lblRecordCount.Text = this.dgDocument.VirtualItemCount.ToString();
			// The resource text's {0} gets the one-based current page and {1} the page count, with
			// "0" as the current page when there are no pages. For example, index 1 of 3 pages
			// gives "2" and "3".
			this.lblPageCount.Text = Localization.GetString("lblPageCount.Text", this.LocalResourceFile).Replace("{0}", (this.TotalPages(dgDocument) == 0)? "0" : (this.dgDocument.CurrentPageIndex + 1).ToString()).Replace("{1}", this.TotalPages(dgDocument).ToString());
	
			// The page-size list is rebuilt on every bind with the fixed choices 10, 25, 50 and
			// 100.
			this.cboPageSize.Items.Clear();
			this.cboPageSize.Items.Add(new ListItem("10", "10"));
			this.cboPageSize.Items.Add(new ListItem("25", "25"));
			this.cboPageSize.Items.Add(new ListItem("50", "50"));
			this.cboPageSize.Items.Add(new ListItem("100", "100"));
			// Selecting a value that is not in the list throws. The empty catch means a grid page
			// size outside these four leaves the list at its default selection.
			try {
				this.cboPageSize.SelectedValue = this.dgDocument.PageSize.ToString();
			}
			catch {}

			this.cboJumpToPageTop.Items.Clear();
			this.cboJumpToPage.Items.Clear();
			// Both jump lists get one entry per page, with one-based text and a zero-based value,
			// so index 0 reads "1".
			for (int i=0; i < TotalPages(dgDocument); i++) {
				this.cboJumpToPageTop.Items.Add(new ListItem((i + 1).ToString(), i.ToString()));
				this.cboJumpToPage.Items.Add(new ListItem((i + 1).ToString(), i.ToString()));
			}
			// Entries are added in page order starting at 0, so the selected index equals the page
			// index.
			this.cboJumpToPageTop.SelectedIndex = this.dgDocument.CurrentPageIndex;
			this.cboJumpToPage.SelectedIndex = this.dgDocument.CurrentPageIndex;
		}
		private void SetupNavigationPager() {
			string __sImageUrl = "";
			// First is enabled only when there is more than one page and the grid is past page 0.
			// A disabled button gets onclick "return false;" so the browser does not post back.
			if (this.dgDocument.VirtualItemCount > this.dgDocument.PageSize && this.dgDocument.CurrentPageIndex > 0) {
				__sImageUrl = Localization.GetString("imgFirst.ImageUrl", this.LocalResourceFile); 
				this.imgFirst.Attributes.Remove("onclick");
				this.imgFirstTop.Attributes.Remove("onclick");
			}
			else {
				__sImageUrl = Localization.GetString("imgFirst.ImageUrlOff", this.LocalResourceFile); 
				this.imgFirst.Attributes.Add("onclick","return false;");
				this.imgFirstTop.Attributes.Add("onclick","return false;");
			}
			this.imgFirst.ImageUrl = __sImageUrl;
			this.imgFirstTop.ImageUrl = __sImageUrl;

			// Last and Next share one rule: they are enabled while the index is below LastPage.
			// With 25 items at 10 per page, that means indexes 0 and 1.
			if (this.dgDocument.VirtualItemCount > this.dgDocument.PageSize && this.dgDocument.CurrentPageIndex < this.LastPage(dgDocument)) {
				__sImageUrl = Localization.GetString("imgLast.ImageUrl", this.LocalResourceFile); 
				this.imgLast.Attributes.Remove("onclick");
				this.imgLastTop.Attributes.Remove("onclick");
			}
			else {
				__sImageUrl = Localization.GetString("imgLast.ImageUrlOff", this.LocalResourceFile); 
				this.imgLast.Attributes.Add("onclick","return false;");
				this.imgLastTop.Attributes.Add("onclick","return false;");
			}
			this.imgLast.ImageUrl = __sImageUrl;
			this.imgLastTop.ImageUrl = __sImageUrl;

			if (this.dgDocument.VirtualItemCount > this.dgDocument.PageSize && this.dgDocument.CurrentPageIndex < this.LastPage(dgDocument)) {
				__sImageUrl = Localization.GetString("imgNext.ImageUrl", this.LocalResourceFile); 
				this.imgNext.Attributes.Remove("onclick");
				this.imgNextTop.Attributes.Remove("onclick");
			}
			else {
				__sImageUrl = Localization.GetString("imgNext.ImageUrlOff", this.LocalResourceFile); 
				this.imgNext.Attributes.Add("onclick","return false;");
				this.imgNextTop.Attributes.Add("onclick","return false;");
			}
			this.imgNext.ImageUrl = __sImageUrl;
			this.imgNextTop.ImageUrl = __sImageUrl;

			// Previous follows the same rule as First, written here as index >= 1.
			if (this.dgDocument.VirtualItemCount > this.dgDocument.PageSize && this.dgDocument.CurrentPageIndex >= 1) {
				__sImageUrl = Localization.GetString("imgPrevious.ImageUrl", this.LocalResourceFile); 
				this.imgPrevious.Attributes.Remove("onclick");
				this.imgPreviousTop.Attributes.Remove("onclick");
			}
			else {
				__sImageUrl = Localization.GetString("imgPrevious.ImageUrlOff", this.LocalResourceFile); 
				this.imgPrevious.Attributes.Add("onclick","return false;");
				this.imgPreviousTop.Attributes.Add("onclick","return false;");
			}
			this.imgPrevious.ImageUrl = __sImageUrl;
			this.imgPreviousTop.ImageUrl = __sImageUrl;
		}
		/// <summary>
		/// Handles the command arguments F, P, N and L from both the top and bottom button sets.
		/// </summary>
		protected void imgNavigation_Command(object sender, CommandEventArgs e) {
			switch (e.CommandArgument.ToString()) {
				case "F": this.dgDocument.CurrentPageIndex = 0; break;		//First
				// There is no bounds check here. At the edges the buttons are disabled on the
				// client, and BindData clamps an index above the last page down to it.
				case "P": this.dgDocument.CurrentPageIndex = (this.dgDocument.CurrentPageIndex - 1); break;		//Previous
				case "N": this.dgDocument.CurrentPageIndex = (this.dgDocument.CurrentPageIndex + 1); break;		//Next
				case "L": this.dgDocument.CurrentPageIndex = this.LastPage(this.dgDocument); break;	//Last
			}
			this.BindData();
		}
		private void cboJumpToPage_SelectedIndexChanged(object sender, System.EventArgs e) {
			// The list values are zero-based page indexes, as set in SetupNavigationStatistics.
			this.dgDocument.CurrentPageIndex = int.Parse(((DropDownList)sender).SelectedItem.Value);
			BindData();
		}
		/// <summary>
		/// Recomputes the page count for the new page size from the record count that
		/// SetupNavigationStatistics wrote into lblRecordCount on the last bind.
		/// </summary>
		private void cboPageSize_SelectedIndexChanged(object sender, System.EventArgs e) {
			//Get the old value
			int __iRecordCount = int.Parse(this.lblRecordCount.Text);
			
			//Set the new page size
			this.dgDocument.PageSize = int.Parse(((DropDownList)sender).SelectedItem.Value);

			// Example: 45 records, viewing index 4 at 10 per page, switched to 25 per page. 45 /
			// 25 = 1 with remainder 20, which gives 2 pages, so the index drops to 1.
			int __iReminder = (__iRecordCount % this.dgDocument.PageSize);
			int __iNewTotalPageCount = __iRecordCount / this.dgDocument.PageSize;
			if (__iReminder > 0) {
				__iNewTotalPageCount = __iNewTotalPageCount + 1;
			}
			// The second test skips clamping when there are no records, because the new page count
			// is then 0.
			if ((this.dgDocument.CurrentPageIndex >= __iNewTotalPageCount) && ((__iNewTotalPageCount - 1) >= 0)) {
				this.dgDocument.CurrentPageIndex = __iNewTotalPageCount  - 1;
			}
			BindData();
		}
		/// <summary>
		/// Appends an up arrow for ASC or a down arrow for DESC to the header cell of the first
		/// column whose SortExpression equals SortFieldName.
		/// </summary>
		private void SetupDatagridSort(DataGridItemEventArgs e) {

			//Get the collection
			int __iDataGridColumnCount = this.dgDocument.Columns.Count;
			int __iCounter = 0;
			string __sIconPath = "";

			//Check if is a valid column
			if (this.SortFieldName != string.Empty) {
				if (this.SortFieldDirection == "ASC") {
					__sIconPath = this.ResolveUrl("images/dgArrowU.png");
				}
				else {
					__sIconPath = this.ResolveUrl("images/dgArrowD.png");
				}
				for (__iCounter = 0; __iCounter <= (__iDataGridColumnCount - 1); __iCounter++) {
					if (this.dgDocument.Columns[__iCounter].SortExpression == this.SortFieldName) {
						// The loop breaks on the first match, so at most one header carries an
						// arrow.
						e.Item.Cells[__iCounter].Controls.Add(new System.Web.UI.LiteralControl("&nbsp;<img src='" + __sIconPath + "'>")); 
						break;
					}
				}
			}
		}
		/// <summary>
		/// Clicking the sorted column toggles ASC and DESC, and clicking another column starts it
		/// at ASC. The page index goes back to 0 so the new order is shown from its start.
		/// </summary>
		protected void dgDocument_SortCommand(object source, DataGridSortCommandEventArgs e) {

			if (this.SortFieldName != string.Empty) {
				if (this.SortFieldName == e.SortExpression) {
					if (this.SortFieldDirection == "ASC") {
						this.SortFieldDirection = "DESC";
					}
					else {
						this.SortFieldDirection = "ASC";
					}
				}
				else {
					this.SortFieldDirection = "ASC";
				}
			}
			this.SortFieldName = e.SortExpression;
			this.dgDocument.CurrentPageIndex = 0;
			BindData();
		}
		/// <summary>
		/// Fails when the user box names no user in this portal. A blank box leaves args.IsValid at
		/// its default of true.
		/// </summary>
		public void ValidateDataUser(Object source, ServerValidateEventArgs args) {
			//Validate user name
			UserInfo __oUser = null; 

			if (this.txtUser.Text.Trim() != string.Empty) {
				__oUser = UserController.GetUserByName(this.PortalId, this.txtUser.Text.Trim(), false);

				if(__oUser==null) {
					args.IsValid = false;
				}
				else {
					args.IsValid = true;
				}
			}
		}
		/// <summary>
		/// Marks a date box's data-type validator invalid when its non-blank text fails
		/// DateTime.Parse under the current culture, then runs Page.Validate. Callers read
		/// Page.IsValid right after.
		/// </summary>
		private void ValidateData() {
			try {
				if (this.txtDateStart.Text.Trim() != string.Empty) {
					DateTime.Parse(this.txtDateStart.Text);
				}
			}
			catch {
				this.valDateStartDataType.IsValid = false;
			}
			try {
				if (this.txtDateEnd.Text.Trim() != string.Empty) {
					DateTime.Parse(this.txtDateEnd.Text);
				}
			}
			catch {
				this.valDateEndDataType.IsValid = false;
			}
			this.Page.Validate();
		}
		protected void BindData() {
			// Visibility is first set to the has-data state, and the empty branches below flip it
			// back.
			this.lblDocument.Visible = false;
			this.dgDocument.Visible = true;
			this.tbNav1.Visible = true;
			this.tbNav2.Visible = true;

			ValidateData();
			// On invalid input nothing is queried and the grid is not rebound.
			if (Page.IsValid) {

				//Search for stats by user
				UserInfo __oUser = null;
				int __iUserId = Int32.MinValue;

                if (txtUser.Text.Trim() != string.Empty)
                {
					__oUser = UserController.GetUserByName(this.PortalId, this.txtUser.Text.Trim(), false);
                    if (__oUser != null)
                    {
                        __iUserId = __oUser.UserID;
                    }
				}

				//Check if there are any document
				MiveVioController __oDocumentLibraryController = new MiveVioController();
				// The count query uses the same user and date filters as the page query.
				// VirtualItemCount then holds the total that TotalPages, LastPage and the pager
				// read.
				this.dgDocument.VirtualItemCount = __oDocumentLibraryController.SelectFolderStatsCount(__iUserId, this.PortalId, (this.txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim())), (this.txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(this.txtDateEnd.Text.Trim())));
				
				// Only with a positive count is the index clamped and one page fetched. The
				// controller gets a one-based page number (CurrentPageIndex + 1), the page size,
				// and the sort clause or null.
				if (this.dgDocument.VirtualItemCount > 0) {
					//Reset the index if we are on a lower page as the selected one
					if (this.dgDocument.CurrentPageIndex > 0) {
						// Example: on index 4 at 10 per page, a new filter that yields 25 records
						// makes LastPage 2, so the index drops to 2.
						if (this.dgDocument.CurrentPageIndex > this.LastPage(this.dgDocument)) {
							//Need to adjust the counter down to the last page
							this.dgDocument.CurrentPageIndex = this.LastPage(this.dgDocument);
						}
					}

					//-- Get the Document content
					ArrayList __oArrayList = __oDocumentLibraryController.SelectFolderStatsPaging(__iUserId, this.PortalId, (this.txtDateStart.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(txtDateStart.Text.Trim())), (this.txtDateEnd.Text.Trim() == string.Empty ? DateTime.MinValue : DateTime.Parse(this.txtDateEnd.Text.Trim())), (this.SortFieldName != null ? this.SortFieldName + " " + this.SortFieldDirection : null), (this.dgDocument.CurrentPageIndex + 1), this.dgDocument.PageSize);
				
					if (__oArrayList.Count > 0) {
						this.dgDocument.DataSource = __oArrayList;
						// FolderID becomes the row key that the Details command reads back.
						this.dgDocument.DataKeyField = "FolderID";
						this.dgDocument.DataBind();
						// The pager images and lists depend on VirtualItemCount and the clamped
						// index, so they are refreshed after every bind that returns rows.
						this.SetupNavigationPager();
						this.SetupNavigationStatistics();
					}
					else {
						// A positive count with an empty page still shows the no-data label and
						// hides both navigation tables.
						this.lblDocument.Visible = true;
						this.dgDocument.Visible = false;
						this.tbNav1.Visible = false;
						this.tbNav2.Visible = false;
					}
				}
				else {
					this.lblDocument.Visible = true;
					this.dgDocument.Visible = false;
					this.tbNav1.Visible = false;
					this.tbNav2.Visible = false;
				}
			}
		}
		
		//---------------
		// SECTION: IActionable

		public ModuleActionCollection ModuleActions {
			get {
				// With return-URL parameters, the module ID is added to them and both statistics
				// links are built through XSSecurity. Otherwise plain links carry the control keys
				// "statsdoc" and "statscat" and the mid parameter.
				Hashtable oParams = XSSecurity.GetReturnUrlParameters(Page.Request.Url);
				string sNavigateUrlDoc = string.Empty;
				string sNavigateUrlCat = string.Empty;

				if (oParams != null) {
					oParams.Add("mid", this.ModuleId);
					sNavigateUrlDoc = XSSecurity.GetNavigateUrl(this.PortalSettings.ActiveTab.TabID, "statsdoc", oParams);
					sNavigateUrlCat = XSSecurity.GetNavigateUrl(this.PortalSettings.ActiveTab.TabID, "statscat", oParams);
				}
				else {
					sNavigateUrlDoc = Globals.NavigateURL(this.PortalSettings.ActiveTab.TabID, "statsdoc", "mid=" + this.ModuleId.ToString());
					sNavigateUrlCat = Globals.NavigateURL(this.PortalSettings.ActiveTab.TabID, "statscat","mid=" + this.ModuleId.ToString());
				}

				// Builds three entries, each requiring edit access: document statistics, category
				// statistics, and back to the current tab.
				ModuleActionCollection Actions = new ModuleActionCollection();
				Actions.Add(this.GetNextActionID(), Localization.GetString("actionStatsDoc.Text", this.LocalResourceFile), ModuleActionType.AddContent, "", "", sNavigateUrlDoc, false, SecurityAccessLevel.Edit, true, false);
				Actions.Add(this.GetNextActionID(), Localization.GetString("actionStatsCat.Text", this.LocalResourceFile), ModuleActionType.AddContent, "", "", sNavigateUrlCat, false, SecurityAccessLevel.Edit, true, false);
				Actions.Add(this.GetNextActionID(), Localization.GetString("actionBack.Text", this.LocalResourceFile), ModuleActionType.AddContent, "", "", Globals.NavigateURL(this.TabId), false, SecurityAccessLevel.Edit, true, false);

				return Actions;
			}
		}

	}
}
