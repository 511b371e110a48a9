/*
 * Lists the current user's tracked documents in the chosen folder of this portal, using a DataGrid
 * that fetches one page at a time and can be sorted. On every request Page_Load builds the script
 * include, and on the first request it also localizes labels and images, fills the folder list and
 * binds the grid. Each control event changes grid state and then calls BindData. The events are
 * the paging buttons, the jump lists, the page-size list, a sort header, the per-row track button
 * and the view button. BindData asks MiveVioController for a total count and one page of rows,
 * then redraws the pager and the statistics. Sort field, sort direction and the localization flag
 * survive postbacks in ViewState, and the script is emitted in PreRender.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Text;
using System.Security;

using System.Data.SqlClient;

using DotNetNuke;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Security;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Entities.Modules; 
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.UI.Modules;
using DotNetNuke.Services.Localization;
using DotNetNuke.Security.Roles;

namespace DalveTo.MiveVio
{
    /// <include file='Doc/CodeDoc.xml' path='CodeDoc/MiveVioTrack/class[@name="MiveVioTrack"]/*' />
    public abstract class MiveVioTrack : PortalModuleBase, IActionable
    {
        /// <summary>
        /// The grid uses custom paging: VirtualItemCount holds the total from the controller, and
        /// only the rows of the current page are bound.
        /// </summary>
        protected DataGrid dgDocument;
        /// <summary>
        /// Top and bottom button sets share imgNavigation_Command, and SetupNavigationPager gives
        /// each pair the same image and onclick state.
        /// </summary>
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
        /// <summary>
        /// Both jump lists are rebuilt together and share one handler, which reads the value from
        /// whichever list raised the event.
        /// </summary>
        protected DropDownList cboJumpToPageTop;
        protected DropDownList cboJumpToPage;
        protected Label lblDocument;
        protected System.Web.UI.HtmlControls.HtmlTable tbNav1;
        protected System.Web.UI.HtmlControls.HtmlTable tbNav2;
        protected ImageButton cmdEdit;
        protected HyperLink lnkDownload;
        protected Label lblFolder;
        protected DropDownList cboFolder;

        protected Label lblMessage;
        protected System.Web.UI.HtmlControls.HtmlGenericControl divMiveVio;
        protected Label lblDetTabName ;
        protected Label lblDetTabNameValue;
        protected Label lblFilterOptions ;
        /// <summary>
        /// Holds markup that PreRender registers as a startup script; SetupUI replaces it on each
        /// load, so it is not kept between requests.
        /// </summary>
        private StringBuilder _oJavaScript = null;
        /// <summary>
        /// A missing ViewState entry reads as true, so column localization runs on the first load;
        /// SetupUIFirstLoad then stores false.
        /// </summary>
        protected bool LocalizeDataGrid
        {
            get { return (ViewState["LDG"] == null || (bool)ViewState["LDG"]); }
            set { ViewState["LDG"] = value; }
        }
        protected StringBuilder JavaScript
        {
            get { return _oJavaScript; }
            set { _oJavaScript = value; }
        }
        protected HyperLink cmdBack ;
        protected LinkButton cmdViewTrack;
        /// <summary>
        /// Reads -1 when nothing has been stored; a stored value persists across postbacks through
        /// ViewState.
        /// </summary>
        public int FolderOrCategoryID
        {
            get
            {
                return (ViewState["FCId"] == null ? -1 : (int)ViewState["FCId"]);
            }
            set
            {
                ViewState["FCId"] = value;
            }

        }
        public bool IsFolderTree
        {
            get
            {
                return (ViewState["IsFT"] == null ? false : (bool)ViewState["IsFT"]);
            }
            set
            {
                ViewState["IsFT"] = value;
            }
        }

        /// <summary>
        /// Null until a sort header is clicked; BindData then passes a null sort to the controller.
        /// </summary>
        private string SortFieldName
        {
            get { return (ViewState["SFN"] == null ? null : ViewState["SFN"].ToString()); }
            set { ViewState["SFN"] = value; }
        }

        /// <summary>
        /// Defaults to "ASC" when unset; BindData appends it to the field name, so a field X gives
        /// "X ASC".
        /// </summary>
        private string SortFieldDirection
        {
            get { return (ViewState["SFD"] == null ? "ASC" : ViewState["SFD"].ToString()); }
            set { ViewState["SFD"] = value; }
        }
        /// <summary>
        /// Set by the track command before rebinding; it is separate from the grid's own
        /// CurrentPageIndex, which paging and BindData use.
        /// </summary>
        protected int CurrentPageIndex
        {
            get { return (ViewState["CPI"] == null ? 0 : (int)ViewState["CPI"]); }
            set { ViewState["CPI"] = value; }
        }

        /// <include file='Doc/CodeDoc.xml' path='CodeDoc/MiveVioTrack/method[@name="OnInit"]/*' />
        override protected void OnInit(EventArgs e)
        {
            // Handlers are attached before base.OnInit raises Init; the Load and PreRender
            // handlers attached here run later in the same request.
            InitializeComponent();
            base.OnInit(e);
        }


        /// <summary>
        /// The navigation buttons are told apart inside imgNavigation_Command by their
        /// CommandArgument, not by separate handlers.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmdViewTrack.Click += new System.EventHandler(this.cmdViewTrack_Click);
            {
                this.cboPageSize.SelectedIndexChanged += new EventHandler(cboPageSize_SelectedIndexChanged);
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
                this.Load += new EventHandler(Page_Load);
                this.PreRender += new EventHandler(Page_PreRender);
            }
        }

        private void Page_PreRender(object sender, EventArgs e)
        {

            // JavaScript stays null only if SetupUI did not complete; the fixed key and type
            // register the script once per page.
            if (JavaScript != null)
            {
                this.Page.ClientScript.RegisterStartupScript(this.GetType(), "MiveVioStats", JavaScript.ToString());
            }

        }


        private void Page_Load(object sender, EventArgs e)
        {
            try
            {
                // SetupUI runs on postbacks too, so the script include is rebuilt each request;
                // first-load setup and the first bind happen only on the initial request, and
                // later binds come from event handlers.
                SetupUI();

                if (!Page.IsPostBack)
                {
                    SetupUIFirstLoad();
                    BindData();
                }
            }
            catch (Exception ex)
            {
                // Any error is passed to the platform's module load exception handling instead of
                // propagating.
                Exceptions.ProcessModuleLoadException(this, ex);
            }
        }

        private void cmdViewTrack_Click(object sender, EventArgs e)
        {
            // Rebinds with the current folder selection, keeping the current page index and sort.
            BindData();
        }
        private void SetupUIFirstLoad()
        {
            // Runs once per page visit; after this, the state that must survive postbacks lives in
            // ViewState and in the controls.
            lblDocument.Visible = false;
            lblDocument.Text = Localization.GetString("lblDocument.Text", this.LocalResourceFile);
            if (LocalizeDataGrid)
            {
                dgDocument.Columns[0].FooterText = ".";
                DataGrid t = dgDocument;
                Localization.LocalizeDataGrid(ref t, this.LocalResourceFile);
                // The flag is cleared after one pass, so the column headers are not localized
                // again while this ViewState is carried.
                LocalizeDataGrid = false;
            }
            lblPageSize.Text = Localization.GetString("lblPageSize.Text", this.LocalResourceFile);
            lblTotalRecords.Text = Localization.GetString("lblTotalRecords.Text", this.LocalResourceFile);

            // All navigation images start as the "Off" variants; SetupNavigationPager swaps them
            // after the first bind, based on the page position.
            string sImageUrl = "";
            string sToolTip = "";
            sImageUrl = Localization.GetString("imgFirst.ImageUrlOff", this.LocalResourceFile);
            sToolTip = Localization.GetString("imgFirst.Text", this.LocalResourceFile);
            imgFirst.ImageUrl = sImageUrl;
            imgFirst.ToolTip = sToolTip;
            // Only the First buttons get this client onclick here; SetupNavigationPager later
            // removes it or adds its own.
            imgFirst.Attributes.Add("onclick", "processRequest('');");
            imgFirstTop.ImageUrl = sImageUrl;
            imgFirstTop.ToolTip = sToolTip;
            imgFirstTop.Attributes.Add("onclick", "processRequest('');");


            sImageUrl = Localization.GetString("imgLast.ImageUrlOff", this.LocalResourceFile);
            sToolTip = Localization.GetString("imgLast.Text", this.LocalResourceFile);
            imgLast.ImageUrl = sImageUrl;
            imgLast.ToolTip = sToolTip;
            imgLastTop.ImageUrl = sImageUrl;
            imgLastTop.ToolTip = sToolTip;

            sImageUrl = Localization.GetString("imgNext.ImageUrlOff", this.LocalResourceFile);
            sToolTip = Localization.GetString("imgNext.Text", this.LocalResourceFile);
            imgNext.ImageUrl = sImageUrl;
            imgNext.ToolTip = sToolTip;
            imgNextTop.ImageUrl = sImageUrl;
            imgNextTop.ToolTip = sToolTip;

            sImageUrl = Localization.GetString("imgPrevious.ImageUrlOff", this.LocalResourceFile);
            sToolTip = Localization.GetString("imgPrevious.Text", this.LocalResourceFile);
            imgPrevious.ImageUrl = sImageUrl;
            imgPrevious.ToolTip = sToolTip;
            imgPreviousTop.ImageUrl = sImageUrl;
            imgPreviousTop.ToolTip = sToolTip;

            MiveVioController obj = new MiveVioController();

            // Each folder carries a FolderLevel, and its name gets one "... " per level beyond the
            // first, so level 3 becomes "... ... Name". The folder objects are changed in place
            // before binding.
            ArrayList objFolders = obj.SelectFolderAll(true, base.PortalId);
            ArrayList objFoldersNotIndented = new ArrayList();
            foreach (object oItem in objFolders)
            {
                string sIndentation = "";
                MiveVioInfoFolder oFolder = ((MiveVioInfoFolder)oItem);
                for (int iFolderLevel = 1; iFolderLevel < oFolder.FolderLevel; iFolderLevel++)
                {
                    sIndentation += "... ";

                }
                oFolder.FolderName = sIndentation + oFolder.FolderName;
                objFoldersNotIndented.Add(oFolder);
            }
            cboFolder.DataSource = objFoldersNotIndented;
            cboFolder.DataBind();
            // The first entry's value is int.MinValue as text; BindData parses SelectedValue, so
            // with no folder chosen the controller receives int.MinValue.
            cboFolder.Items.Insert(0, new ListItem(Localization.GetString("cboFolder.Text", this.LocalResourceFile), int.MinValue.ToString()));

            // The back link defaults to this tab's URL, and is replaced by one built from the
            // current URL's return parameters when XSSecurity finds any; ModuleActions repeats
            // this logic.
            System.Collections.Hashtable oParameters = XSSecurity.GetReturnUrlParameters(Page.Request.Url);
            string sReturnUrl = Globals.NavigateURL(TabId);
            if (oParameters != null) { sReturnUrl = XSSecurity.GetNavigateUrl(TabId, "", oParameters); }
            this.cmdBack.NavigateUrl = sReturnUrl;
        }

        public string GetFullUrl(string sRelativeUrl)
        {
            HttpRequest request = HttpContext.Current.Request;
            Uri url = request.Url;
            string portString = (url.IsDefaultPort) ? String.Empty : String.Format(":{0}", request.Url.Port);
            return String.Format("{0}://{1}{2}{3}" + sRelativeUrl,
                url.Scheme, url.Host, portString, request.ApplicationPath);
        }

        private void SetupUI()
        {
            // A new builder is created on each request, holding one script tag whose path is
            // resolved relative to this control.
            StringBuilder objResult = new StringBuilder();
            objResult.Append("<script language=\"javascript\" src=\"" + ResolveUrl("JavaScripts/xsutils.js") + "\" type=\"text/javascript\"></script>");
            JavaScript = objResult;
        }

        private void dgDocument_ItemDataBound(Object sender, DataGridItemEventArgs e)
        {
            // Header rows get the sort arrow, and data rows get their track button set up.
            if (e.Item.ItemType == ListItemType.Header)
            {
                SetupDatagridSort(e);

            }
            if ((e.Item.ItemType == ListItemType.Item) || (e.Item.ItemType == ListItemType.AlternatingItem) || (e.Item.ItemType == ListItemType.SelectedItem))
            {
                // cmdTrack is found by ID and cast directly, so every data row's template must
                // contain it; its onclick attribute is removed and it gets a localized image and
                // tooltip.
                ImageButton cmdTrack = (ImageButton)e.Item.FindControl("cmdTrack");
                cmdTrack.Attributes.Remove("onclick");
                cmdTrack.ImageUrl = Localization.GetString("cmdTrack.ImageUrl", LocalResourceFile);
                cmdTrack.ToolTip = Localization.GetString("cmdTrack.AlternateText", LocalResourceFile);
            }
        }

        private void dgDocument_ItemCommand(Object source, DataGridCommandEventArgs e)
        {
            // Tests CommandArgument, not CommandName, against "Track".
            if (e.CommandArgument.ToString() == "Track")
            {
                CurrentPageIndex = dgDocument.CurrentPageIndex;
                MiveVioController objCtrl = new MiveVioController();
                // The document id comes from the row's DataKeys entry, filled from DocumentID in
                // BindData. After the two controller calls, BindData reloads the count and page,
                // and drops back to the last page if the list shrank.
                objCtrl.SelectDocument(int.Parse(dgDocument.DataKeys[e.Item.ItemIndex].ToString()), UserId);
                objCtrl.DeleteDocumentTrack(int.Parse(dgDocument.DataKeys[e.Item.ItemIndex].ToString()), UserId);
                BindData();
                
            }
        }
        /// <summary>
        /// Ceiling of count divided by page size: 25 items at 10 per page gives 3, 20 gives 2 and 0
        /// gives 0. PageSize must be nonzero.
        /// </summary>
        private int TotalPages(DataGrid dg)
        {
            if (dg.VirtualItemCount % (dg.PageSize) == 0)
            {
                return dg.VirtualItemCount / dg.PageSize;
            }
            else
            {
                return ((dg.VirtualItemCount / dg.PageSize) + 1);
            }
        }

        /// <summary>
        /// Zero-based index of the last page: 25 items at 10 per page gives 2, and 20 gives 1. With
        /// 0 items it gives -1, but BindData calls it only when the count is positive.
        /// </summary>
        private int LastPage(DataGrid dg)
        {
            if (dg.VirtualItemCount % (dg.PageSize) == 0)
            {
                return (dg.VirtualItemCount / dg.PageSize) - 1;
            }
            else
            {
                return (dg.VirtualItemCount / dg.PageSize);
            }
        }

        private void SetupNavigationStatistics()
        {
            // This text is read back as the record count by the page-size handler, so it must stay
            // a plain number.
            lblRecordCount.Text = dgDocument.VirtualItemCount.ToString();
            // The resource text holds {0} for the one-based current page and {1} for the total:
            // index 0 with 25 items at 10 per page shows 1 and 3. It shows 0 when there are no
            // pages.
            lblPageCount.Text = (Localization.GetString("lblPageCount.Text", this.LocalResourceFile).Replace("{0}", TotalPages(dgDocument) == 0 ? "0" : (dgDocument.CurrentPageIndex + 1).ToString()).Replace("{1}", TotalPages(dgDocument).ToString()));

            // The list is rebuilt on each bind. If PageSize is not one of the four values, setting
            // SelectedValue throws, and the empty catch leaves the default selection.
            cboPageSize.Items.Clear();
            cboPageSize.Items.Add(new ListItem("10", "10"));
            cboPageSize.Items.Add(new ListItem("25", "25"));
            cboPageSize.Items.Add(new ListItem("50", "50"));
            cboPageSize.Items.Add(new ListItem("100", "100"));
            try
            {
                cboPageSize.SelectedValue = dgDocument.PageSize.ToString();
            }
            catch { }


            cboJumpToPageTop.Items.Clear();
            cboJumpToPage.Items.Clear();
            // One entry per page, with one-based text and zero-based value, so the selected index
            // matches the grid's page index.
            for (int i = 0; i < TotalPages(dgDocument); i++)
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
            // A button is active only when there is more than one page. First and Previous need
            // index above 0; Next and Last need index below LastPage. Inactive buttons get the Off
            // image and "return false;" so the browser cancels the click. With 25 items at 10 on
            // index 2, First and Previous are on and Next and Last are off.
            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex > 0)
            {
                sImageUrl = Localization.GetString("imgFirst.ImageUrl", this.LocalResourceFile);
                imgFirst.Attributes.Remove("onclick");
                imgFirstTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageUrl = Localization.GetString("imgFirst.ImageUrlOff", this.LocalResourceFile);
                imgFirst.Attributes.Add("onclick", "return false;");
                imgFirstTop.Attributes.Add("onclick", "return false;");
            }
            imgFirst.ImageUrl = sImageUrl;
            imgFirstTop.ImageUrl = sImageUrl;


            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPage(dgDocument))
            {
                sImageUrl = Localization.GetString("imgLast.ImageUrl", this.LocalResourceFile);
                imgLast.Attributes.Remove("onclick");
                imgLastTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageUrl = Localization.GetString("imgLast.ImageUrlOff", this.LocalResourceFile);
                imgLast.Attributes.Add("onclick", "return false;");
                imgLastTop.Attributes.Add("onclick", "return false;");
            }
            imgLast.ImageUrl = sImageUrl;
            imgLastTop.ImageUrl = sImageUrl;

            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPage(dgDocument))
            {
                sImageUrl = Localization.GetString("imgNext.ImageUrl", this.LocalResourceFile);
                imgNext.Attributes.Remove("onclick");
                imgNextTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageUrl = Localization.GetString("imgNext.ImageUrlOff", this.LocalResourceFile);
                imgNext.Attributes.Add("onclick", "return false;");
                imgNextTop.Attributes.Add("onclick", "return false;");
            }
            imgNext.ImageUrl = sImageUrl;
            imgNextTop.ImageUrl = sImageUrl;

            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex >= 1)
            {
                sImageUrl = Localization.GetString("imgPrevious.ImageUrl", this.LocalResourceFile);
                imgPrevious.Attributes.Remove("onclick");
                imgPreviousTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageUrl = Localization.GetString("imgPrevious.ImageUrlOff", this.LocalResourceFile);
                imgPrevious.Attributes.Add("onclick", "return false;");
                imgPreviousTop.Attributes.Add("onclick", "return false;");
            }
            imgPrevious.ImageUrl = sImageUrl;
            imgPreviousTop.ImageUrl = sImageUrl;
        }

        protected void imgNavigation_Command(object sender, CommandEventArgs e)
        {
            // F, P, N and L move to the first, previous, next or last page; any other argument
            // leaves the index unchanged but still rebinds.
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

        private void cboJumpToPage_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The value is the zero-based page index stored by SetupNavigationStatistics.
            dgDocument.CurrentPageIndex = int.Parse(((DropDownList)sender).SelectedItem.Value);
            BindData();
        }

        private void cboPageSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Recomputes the page count for the new size from the count shown in lblRecordCount,
            // and moves an index past the end to the last page. With 95 records at size 50 there
            // are 2 pages, so an index of 5 becomes 1. With 0 records the quotient is 0 and the
            // index is left unchanged.
            int iRecordCount = int.Parse(lblRecordCount.Text);
            dgDocument.PageSize = int.Parse(((DropDownList)sender).SelectedItem.Value);
            int iRemainder = iRecordCount % dgDocument.PageSize;
            int iQuotient = iRecordCount / dgDocument.PageSize;
            if (iRemainder > 0)
            {
                iQuotient += 1;
            }
            if (dgDocument.CurrentPageIndex >= iQuotient)
            {
                if ((iQuotient - 1) >= 0)
                {
                    dgDocument.CurrentPageIndex = iQuotient - 1;
                }
            }

            BindData();
        }


        /// <summary>
        /// Adds the arrow image to the header cell of the first column whose SortExpression matches
        /// SortFieldName: up for ASC, down otherwise. Returning on the first match puts at most one
        /// arrow in the header.
        /// </summary>
        private void SetupDatagridSort(DataGridItemEventArgs e)
        {
            int iColCount = dgDocument.Columns.Count;
            int iIndex = 0;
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
                for (iIndex = 0; iIndex <= iColCount - 1; iIndex++)
                {
                    if (dgDocument.Columns[iIndex].SortExpression == SortFieldName)
                    {
                        e.Item.Cells[iIndex].Controls.Add(new LiteralControl("&nbsp;<img src='" + sImageUrl + "'>"));
                        return;
                    }
                }
            }
        }

        protected void dgDocument_SortCommand(Object source, DataGridSortCommandEventArgs e)
        {
            // Clicking the sorted column again toggles the direction, and clicking another column
            // resets it to ASC. From the start, column A gives A ASC, A again gives A DESC, and B
            // gives B ASC. The page returns to 0 so the new order starts from the top.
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

        protected void BindData()
        {
            // Each bind starts from the visible state; the zero-count and empty-page branches
            // below hide the grid and both navigation tables and show lblDocument.
            lblDocument.Visible = false;
            dgDocument.Visible = true;
            tbNav1.Visible = true;
            tbNav2.Visible = true;

            MiveVioController objCtrl = new MiveVioController();
            // The total count must be set first, because the page clamp below and the pager both
            // compute from VirtualItemCount.
            dgDocument.VirtualItemCount = objCtrl.SelectDocumentTrackCount(int.Parse(cboFolder.SelectedValue), UserId, base.PortalId);

            if (dgDocument.VirtualItemCount > 0)
            {
                if (dgDocument.CurrentPageIndex > 0)
                {
                    // Goes back to the last page when the current page no longer exists, as after
                    // choosing a folder with fewer rows. Example: 25 items at 10 per page on index
                    // 2; a folder with one item gives LastPage 0, and the index becomes 0.
                    if (dgDocument.CurrentPageIndex > LastPage(dgDocument))
                    {
                        dgDocument.CurrentPageIndex = LastPage(dgDocument);
                    }
                }

                // The controller takes a one-based page number, so index 0 is sent as 1; the sort
                // is "field direction", or null when no field has been chosen.
                ArrayList obj = objCtrl.SelectDocumentTrackPaging(int.Parse(cboFolder.SelectedValue), UserId, base.PortalId, SortFieldName != null ? SortFieldName + " " + SortFieldDirection : null, dgDocument.CurrentPageIndex + 1, dgDocument.PageSize);
                if (obj.Count > 0)
                {
                    dgDocument.DataSource = obj;
                    // DocumentID becomes the row key that the track command reads from DataKeys.
                    dgDocument.DataKeyField = "DocumentID";
                    dgDocument.DataBind();
                    SetupNavigationPager();
                    SetupNavigationStatistics();
                }
                else
                {
                    // A positive count with an empty page is shown the same way as no rows at all.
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

        /// <include file='Doc/CodeDoc.xml' path='CodeDoc/MiveVioTrack/method[@name="ModuleActions"]/*' />
        public ModuleActionCollection ModuleActions
        {
            get
            {
                // Builds the same return URL as the back link in SetupUIFirstLoad, and offers it
                // as one Back action registered with the Edit access level.
                System.Collections.Hashtable oParameters = XSSecurity.GetReturnUrlParameters(Page.Request.Url);
                string sReturnUrl = Globals.NavigateURL(TabId);
                if (oParameters != null) { sReturnUrl = XSSecurity.GetNavigateUrl(TabId, "", oParameters); }
                

                ModuleActionCollection oActions = new ModuleActionCollection();
                oActions.Add(GetNextActionID(), Localization.GetString("actionBack.Text", this.LocalResourceFile), "AddContent.Action", "", "", sReturnUrl, false, SecurityAccessLevel.Edit, true, false);
                return oActions;
            }
        }

    }
}
