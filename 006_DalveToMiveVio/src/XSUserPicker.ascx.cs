/*
 * A pop-up user picker for a DotNetNuke portal that lists the portal's users in a paged, sortable
 * grid, optionally narrowed by a leading-letter filter, and hands the chosen row back to a field
 * on the opener window. Query-string values (portal, resource file, return control, letter filter)
 * are read lazily and cached for the request, while paging, sorting and one-time localization
 * state live in ViewState so they survive postbacks. The first load localizes the controls and
 * binds. Each later postback goes through one handler (pager buttons, jump lists, page size, sort
 * header), which adjusts the grid state and calls BindData again. BindData fetches the users,
 * fills the grid, then refreshes the pager buttons and statistics.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using DotNetNuke.Common.Utilities; 
using DotNetNuke.Entities.Modules ;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;

using DotNetNuke.Entities.Users; 

namespace DalveTo.MiveVio
{
	/// <summary>
	/// Summary description for XSUserPicker.
	/// </summary>
	public class XSUserPicker : System.Web.UI.UserControl
	{
        #region Controls
        protected System.Web.UI.WebControls.DataGrid dgDocument;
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
        protected System.Web.UI.WebControls.DropDownList cboPageSize;
        protected System.Web.UI.WebControls.Label lblTotalRecords;
        protected System.Web.UI.WebControls.Label lblRecordCount;
        protected System.Web.UI.WebControls.DropDownList cboJumpToPageTop;
        protected System.Web.UI.WebControls.DropDownList cboJumpToPage;
        protected System.Web.UI.WebControls.Label lblDocument;
        protected System.Web.UI.HtmlControls.HtmlTable tbNav1;
        protected System.Web.UI.HtmlControls.HtmlTable tbNav2;
        protected System.Web.UI.WebControls.Label lblMessage;
        protected System.Web.UI.WebControls.Repeater repUserLetterFilter;
        #endregion

        #region Properties
        /// <summary>
        /// Cached value of the "xsrccid" query parameter: the client id of the element on the
        /// opener page that receives the selected value.
        /// </summary>
        private string _sReturnControlClientId = "";
        public string ReturnControlClientId
        {
            get
            {
                // The empty string doubles as "not read yet", so a missing parameter or a failed
                // decode leaves it empty and the query string is checked again on each access.
                if (_sReturnControlClientId == "" && this.Page.Request.QueryString["xsrccid"] != null)
                {
                    try
                    {
                        _sReturnControlClientId = Server.UrlDecode(this.Page.Request.QueryString["xsrccid"]);
                    }
                    catch { _sReturnControlClientId = ""; }
                }
                return _sReturnControlClientId;
            }
        }

        private int _iDocumentID = -1;
        public int DocumentID
        {
            get
            {

                // -1 is both the default and the "not read yet" marker; a value that fails
                // int.Parse also falls back to -1.
                if (_iDocumentID == -1 && this.Page.Request.QueryString["xsdid"] != null)
                {
                    try
                    {
                        _iDocumentID = int.Parse(this.Page.Request.QueryString["xsdid"]);
                    }
                    catch { _iDocumentID = -1; }
                }
                return _iDocumentID;
            }
        }

        private int _iPortalID = -1;
        public int PortalID
        {
            get
            {

                // PortalID is passed straight to the user queries in BindData; when "xspid" is
                // missing or not an integer it stays -1.
                if (_iPortalID == -1 && this.Page.Request.QueryString["xspid"] != null)
                {
                    try
                    {
                        _iPortalID = int.Parse(this.Page.Request.QueryString["xspid"]);
                    }
                    catch { _iPortalID = -1; }
                }
                return _iPortalID;
            }
        }

        private string _sLocalResourceFile = "";
        public string LocalResourceFile
        {
            get
            {
                // Resource file path for every Localization.GetString call in this control, taken
                // URL-decoded from "xslrf"; if it is absent, lookups get an empty path.
                if (_sLocalResourceFile == "" && this.Page.Request.QueryString["xslrf"] != null)
                {
                    try
                    {
                        _sLocalResourceFile = Server.UrlDecode(this.Page.Request.QueryString["xslrf"]);
                    }
                    catch { _sLocalResourceFile = ""; }
                }
                return _sLocalResourceFile;
            }
        }

        private bool _bDisplayDocumentDescription = true;
        public bool DisplayDocumentDescription
        {
            get { return _bDisplayDocumentDescription; }
            set { _bDisplayDocumentDescription = value; }
        }

        private bool _bDisplayDocumentSize = true;
        public bool DisplayDocumentSize
        {
            get { return _bDisplayDocumentSize; }
            set { _bDisplayDocumentSize = value; }
        }

        protected bool LocalizeDataGrid
        {
            get
            {
                // A missing ViewState entry reads as true, so localization runs on the first load,
                // and SetupUIFirstLoad then stores false so it runs only once per page lifetime.
                return (ViewState["LDG"] == null || ((bool)ViewState["LDG"] == true));
            }
            set
            {
                ViewState["LDG"] = value;
            }
        }

        private StringBuilder _oJavaScript;
        protected StringBuilder JavaScript
        {
            get { return _oJavaScript; }
            set { _oJavaScript = value; }
        }

        public int FolderOrCategoryID
        {
            get
            {
                // Stored in ViewState so the value survives postbacks; -1 when never set.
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

        public bool IsFolderTree
        {
            get
            {
                return (ViewState["IsFT"] != null && (bool)ViewState["IsFT"] == true);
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
                return (ViewState["IsFV"] != null && (bool)ViewState["IsFV"] == true);
            }
            set
            {
                ViewState["IsFV"] = value;
            }
        }
        #endregion

        #region Properties For Sorting
        private string SortFieldName
        {
            get
            {
                // Null means no sort column has been chosen yet; BindData treats null or empty as
                // unsorted.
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

        private string SortFieldDirection
        {
            get
            {
                // Defaults to "ASC"; dgDocument_SortCommand switches it between "ASC" and "DESC".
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
        #endregion

        #region Security
        private bool _bAllowDocumentAdd; // = false; don't need to explicitly declare set to false
        protected bool AllowDocumentAdd
        {
            get { return _bAllowDocumentAdd; }
            set { _bAllowDocumentAdd = value; }
        }

        private bool _bAllowDocumentEdit; // = false; don't need to explicitly declare set to false
        protected bool AllowDocumentEdit
        {
            get { return _bAllowDocumentEdit; }
            set { _bAllowDocumentEdit = value; }
        }
        #endregion

        #region Paging
        protected int CurrentPageIndex
        {
            get
            {
                // Zero-based page index kept in ViewState; dgDocument_ItemCommand copies the
                // grid's index into it.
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
        #endregion

        #region Properties (User Filter)
        protected string UserLetterFilter
        {
            get
            {
                // Letter prefix from the "xsulf" query parameter; links built by
                // GetUserLetterFilterURL set it, and an empty value means no filter.
                if (Request.QueryString["xsulf"] != null)
                    return Request.QueryString["xsulf"];
                else
                    return string.Empty;
            }
        }
        #endregion

        #region Web Form Designer Generated Code

        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            // InitializeComponent runs before base.OnInit so every event handler is attached
            // before the Load event fires.
            base.OnInit(e);
        }

        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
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
            this.PreRender += new System.EventHandler(this.Page_PreRender);

        }
        #endregion

        #region Page Event Handlers
        private void Page_PreRender(object sender, System.EventArgs e)
        {
            // Only emits a startup script when something has put a builder into JavaScript; the
            // fixed key means it is registered at most once per page.
            if (JavaScript != null)
            {
                this.Page.ClientScript.RegisterStartupScript(this.GetType(),"MiveVioUserPicker", JavaScript.ToString());
            }

        }

        /// <summary>
        /// Page Load Event
        /// Perform Common Initialization Task
        /// </summary>
        private void Page_Load(object sender, System.EventArgs e)
        {
            try
            {
                // SetupUI runs on every request, but the first-load setup and binding run only on
                // the initial GET; on postbacks the control and pager events rebind.
                SetupUI();

                if (!Page.IsPostBack)
                {
                    SetupUIFirstLoad();
                    BindData();
                }

            }
            catch (Exception exc) //Module failed to load
            {
                // Any failure during load is handed to the DotNetNuke module exception handler,
                // not thrown to the page.
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }

        /// <summary>
        /// Set up UI elements that don't involve any databinding
        /// </summary>
        private void SetupUIFirstLoad()
        {
            // The localized "UserLetterFilter.Text" string is a comma-separated list, and each
            // entry becomes one repeater item, e.g. "A,B,C" gives three filter links.
            string sUserLetterFilter = Localization.GetString("UserLetterFilter.Text",LocalResourceFile);
            string[] sUserLetterFilterSplitArray = sUserLetterFilter.Split(',');
            repUserLetterFilter.DataSource = sUserLetterFilterSplitArray;
            repUserLetterFilter.DataBind();


            lblDocument.Visible = false;
            lblDocument.Text = Localization.GetString("lblDocument.Text",LocalResourceFile);

            if (LocalizeDataGrid == true)
            {
                // Sets a footer text on the first column before calling the DotNetNuke grid
                // localizer; the flag is cleared afterwards so this happens once.
                dgDocument.Columns[0].FooterText = ".";
                DataGrid dg = dgDocument;
                Localization.LocalizeDataGrid(ref dg, LocalResourceFile);
                LocalizeDataGrid = false;
            }

            lblPageSize.Text = Localization.GetString("lblPageSize.Text", LocalResourceFile);
            lblTotalRecords.Text = Localization.GetString("lblTotalRecords.Text", LocalResourceFile);

            string sImageURL = "";
            string sText = "";

            // Each pager button starts in its "Off" image; SetupNavigationPager later switches the
            // image and click behaviour once the record count is known.
            sImageURL = Localization.GetString("imgFirst.ImageUrlOff", LocalResourceFile);
            sText = Localization.GetString("imgFirst.Text", LocalResourceFile);
            imgFirst.ImageUrl = sImageURL;
            imgFirst.ToolTip = sText;
            // Only the First buttons get this initial client onclick; SetupNavigationPager
            // overwrites or removes it after binding.
            imgFirst.Attributes.Add("onclick", "processRequest('');");
            imgFirstTop.ImageUrl = sImageURL;
            imgFirstTop.ToolTip = sText;
            imgFirstTop.Attributes.Add("onclick", "processRequest('');");


            sImageURL = Localization.GetString("imgLast.ImageUrlOff", LocalResourceFile);
            sText = Localization.GetString("imgLast.Text", LocalResourceFile);
            imgLast.ImageUrl = sImageURL;
            imgLast.ToolTip = sText;
            imgLastTop.ImageUrl = sImageURL;
            imgLastTop.ToolTip = sText;


            sImageURL = Localization.GetString("imgNext.ImageUrlOff", LocalResourceFile);
            sText = Localization.GetString("imgNext.Text", LocalResourceFile);
            imgNext.ImageUrl = sImageURL;
            imgNext.ToolTip = sText;
            imgNextTop.ImageUrl = sImageURL;
            imgNextTop.ToolTip = sText;


            sImageURL = Localization.GetString("imgPrevious.ImageUrlOff", LocalResourceFile);
            sText = Localization.GetString("imgPrevious.Text", LocalResourceFile);
            imgPrevious.ImageUrl = sImageURL;
            imgPrevious.ToolTip = sText;
            imgPreviousTop.ImageUrl = sImageURL;
            imgPreviousTop.ToolTip = sText;
        }

        /// <summary>
        /// Set up UI elements like visibility
        /// </summary>
        private void SetupUI()
        {

        }
        #endregion

        #region Event Handlers

        private void dgDocument_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            // Header rows get the sort arrow; data rows get a localized image and tooltip on their
            // select button.
            if (e.Item.ItemType == ListItemType.Header)
            {
                DataGrid dgDocument = (DataGrid)sender;
                SetupDatagridSort(e);
            }
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.SelectedItem)
            {
                // FindControl returns null when a row template has no "cmdSelect" button, so those
                // rows are skipped.
                if (e.Item.FindControl("cmdSelect") != null)
                {
                    ImageButton imgSelect = (ImageButton)e.Item.FindControl("cmdSelect");
                    imgSelect.ImageUrl = Localization.GetString("cmdSelect.ImageUrl",LocalResourceFile);
                    imgSelect.ToolTip = Localization.GetString("cmdSelect.AlternateText", LocalResourceFile);
                }
            }

        }

        private void dgDocument_ItemCommand(object source, DataGridCommandEventArgs e)
        {
            // Selecting a row writes a script that puts the row's first cell text into the opener
            // element named by ReturnControlClientId and then closes the pop-up. Both values pass
            // through EncodeJsString, because they are placed inside single-quoted JavaScript
            // strings.
            if (e.CommandArgument.ToString() == "Select")
            {
                Response.Write("<script language='JavaScript'>window.opener.document.getElementById('" + EncodeJsString(ReturnControlClientId) + "').value='" + EncodeJsString(e.Item.Cells[0].Text) + "';window.close();</script>");
                CurrentPageIndex = dgDocument.CurrentPageIndex;
            }

        }

        //Helper Method
        private static string EncodeJsString(string sValue)
        {
            if (sValue == null)
                return string.Empty;
            StringBuilder sb = new StringBuilder(sValue.Length);
            foreach (char c in sValue)
            {
                if (char.IsLetterOrDigit(c) || c == ' ' || c == '_' || c == '-' || c == '.')
                    sb.Append(c);
                else
                    sb.AppendFormat("\\u{0:x4}", (int)c);
            }
            return sb.ToString();
        }

        //Datagrid Paging
        //Helper Method
        private int TotalPages(System.Web.UI.WebControls.DataGrid dg)
        {
            // Ceiling division of the record count by the page size. For example, 57 records at 10
            // per page gives 5 with remainder 7, so 6 pages; 50 records gives exactly 5 pages, and
            // 0 records gives 0.
            if (dg.VirtualItemCount % dg.PageSize == 0)
                return dg.VirtualItemCount / dg.PageSize;
            else
                return (dg.VirtualItemCount / dg.PageSize) + 1;
        }

        //Helper Method
        private int LastPageIndex(System.Web.UI.WebControls.DataGrid dg)
        {
            // Zero-based index of the final page. For example, 57 records at 10 per page gives 5,
            // and 50 records gives 4; when the count fits in one page (including 0 records) the
            // result is 0.
            if (dg.VirtualItemCount % dg.PageSize == 0)
            {
                if (dg.VirtualItemCount <= dg.PageSize)
                    return 0;
                else
                    return (dg.VirtualItemCount / dg.PageSize) - 1;
            }
            else
                return (dg.VirtualItemCount / dg.PageSize);
        }

        private void SetupNavigationStatistics()
        {
            // Record count comes from VirtualItemCount, the total that BindData sets, not from the
            // rows on the current page.
            lblRecordCount.Text = dgDocument.VirtualItemCount.ToString();
            // The localized text fills {0} with the one-based current page and {1} with the total.
            // With no pages it shows 0 instead of 1, e.g. "Page 0 of 0".
            lblPageCount.Text = Localization.GetString("lblPageCount.Text", LocalResourceFile).Replace("{0}", (TotalPages(dgDocument) == 0 ? "0" : (dgDocument.CurrentPageIndex + 1).ToString())).Replace("{1}", TotalPages(dgDocument).ToString());

            // The page-size list is rebuilt on each bind with the fixed choices 10, 25, 50 and
            // 100.
            cboPageSize.Items.Clear();
            cboPageSize.Items.Add(new ListItem("10", "10"));
            cboPageSize.Items.Add(new ListItem("25", "25"));
            cboPageSize.Items.Add(new ListItem("50", "50"));
            cboPageSize.Items.Add(new ListItem("100", "100"));

            // Setting SelectedValue to a size not in the list throws; the empty catch keeps the
            // list's default selection in that case.
            try
            {
                //Will Fail for All Option which is not in the list
                cboPageSize.SelectedValue = dgDocument.PageSize.ToString();
            }
            catch
            { }


			// Both jump lists are rebuilt with one entry per page: the text is one-based and the
			// value is the zero-based index, e.g. text "3" with value "2".
			cboJumpToPageTop.Items.Clear();
			cboJumpToPage.Items.Clear();
			for (int i = 0; i < TotalPages(dgDocument); i++)
			{
				cboJumpToPageTop.Items.Add(new ListItem((i + 1).ToString(), i.ToString()));
                cboJumpToPage.Items.Add(new ListItem((i + 1).ToString(), i.ToString()));
			}

            // The list indexes match the page indexes, so the current page is selected by
            // position.
            cboJumpToPageTop.SelectedIndex = dgDocument.CurrentPageIndex;
            cboJumpToPage.SelectedIndex = dgDocument.CurrentPageIndex;
        }

        /// <summary>
        /// Every button pair, top and bottom, follows one rule: it is active only when the records
        /// span more than one page and the current page is not already at that end. Inactive
        /// buttons show the "Off" image and get onclick "return false;", so a click in the browser
        /// does not post back.
        /// </summary>
        private void SetupNavigationPager()
        {
            string sImageURL = "";

            //First
            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex > 0)
            {
                sImageURL = Localization.GetString("imgFirst.ImageUrl", LocalResourceFile);
                imgFirst.Attributes.Remove("onclick");
                imgFirstTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageURL = Localization.GetString("imgFirst.ImageUrlOff", LocalResourceFile);
                imgFirst.Attributes.Add("onclick", "return false;");
                imgFirstTop.Attributes.Add("onclick", "return false;");

            }
            imgFirst.ImageUrl = sImageURL;
            imgFirstTop.ImageUrl = sImageURL;

            //Last
            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPageIndex(dgDocument))
            {
                sImageURL = Localization.GetString("imgLast.ImageUrl", LocalResourceFile);
                imgLast.Attributes.Remove("onclick");
                imgLastTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageURL = Localization.GetString("imgLast.ImageUrlOff", LocalResourceFile);
                imgLast.Attributes.Add("onclick", "return false;");
                imgLastTop.Attributes.Add("onclick", "return false;");
            }
            imgLast.ImageUrl = sImageURL;
            imgLastTop.ImageUrl = sImageURL;

            //Next
            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex < LastPageIndex(dgDocument))
            {
                sImageURL = Localization.GetString("imgNext.ImageUrl", LocalResourceFile);
                imgNext.Attributes.Remove("onclick");
                imgNextTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageURL = Localization.GetString("imgNext.ImageUrlOff", LocalResourceFile);
                imgNext.Attributes.Add("onclick", "return false;");
                imgNextTop.Attributes.Add("onclick", "return false;");
            }
            imgNext.ImageUrl = sImageURL;
            imgNextTop.ImageUrl = sImageURL;

            //Previous
            if (dgDocument.VirtualItemCount > dgDocument.PageSize && dgDocument.CurrentPageIndex >= 1)
            {
                sImageURL = Localization.GetString("imgPrevious.ImageUrl", LocalResourceFile);
                imgPrevious.Attributes.Remove("onclick");
                imgPreviousTop.Attributes.Remove("onclick");
            }
            else
            {
                sImageURL = Localization.GetString("imgPrevious.ImageUrlOff", LocalResourceFile);
                imgPrevious.Attributes.Add("onclick", "return false;");
                imgPreviousTop.Attributes.Add("onclick", "return false;");
            }
            imgPrevious.ImageUrl = sImageURL;
            imgPreviousTop.ImageUrl = sImageURL;
        }

        protected void imgNavigation_Command(object sender, CommandEventArgs e)
        {
            // "F", "P", "N" and "L" move to the first, previous, next and last page. Any other
            // argument leaves the index unchanged but still rebinds. Previous and Next do no
            // bounds checks, because the pager's "return false;" stops clicks at the ends.
            switch (e.CommandArgument.ToString())
            {
                case "F":
                    {
                        dgDocument.CurrentPageIndex = 0;
                        break;
                    }
                case "P":
                    {
                        dgDocument.CurrentPageIndex -= 1;
                        break;
                    }
                case "N":
                    {
                        dgDocument.CurrentPageIndex += 1;
                        break;
                    }
                case "L":
                    {
                        dgDocument.CurrentPageIndex = LastPageIndex(dgDocument);
                        break;
                    }
            }
            BindData();
        }

        private void cboJumpToPage_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // The selected item's value is the zero-based page index that
            // SetupNavigationStatistics stored.
            dgDocument.CurrentPageIndex = int.Parse(((DropDownList)sender).SelectedItem.Value);
            BindData();
        }

        private void cboPageSize_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Reads the total record count shown in lblRecordCount, which
            // SetupNavigationStatistics filled on the previous bind.
            int iOldPageSize = int.Parse(lblRecordCount.Text);
            dgDocument.PageSize = int.Parse(((DropDownList)sender).SelectedItem.Value);

            // Recomputes the page count at the new size and clamps the current page to it. For
            // example, 57 records at a new size of 25 gives 57/25 = 2 with remainder 7, so 3
            // pages; a current index of 4 becomes 2. With 0 records there is no valid last index,
            // so the index is left unchanged.
            int iModPageSize = iOldPageSize % dgDocument.PageSize;
            int iOldTotalPages = iOldPageSize / dgDocument.PageSize;
            if (iModPageSize > 0)
                iOldTotalPages++;
            if (dgDocument.CurrentPageIndex >= iOldTotalPages && (iOldTotalPages - 1) >= 0)
            {
                dgDocument.CurrentPageIndex = (iOldTotalPages - 1);
            }

            BindData();
        }

        // Datagrid Sorting
        private void SetupDatagridSort(DataGridItemEventArgs e)
        {
            int iColumnCount = dgDocument.Columns.Count;
            int iColumnIndex = 0;
            string sImageURL = "";

            // Picks the up arrow for ascending and the down arrow for descending, then adds it to
            // the header cell of the first column whose SortExpression equals the current sort
            // field.
            if (SortFieldName != string.Empty)
            {
                if (SortFieldDirection == "ASC")
                {
                    sImageURL = this.ResolveUrl("images/dgArrowU.png");
                }
                else
                {
                    sImageURL = this.ResolveUrl("images/dgArrowD.png");
                }

                for (iColumnIndex = 0; iColumnIndex <= iColumnCount - 1; iColumnIndex++)
                {
                    if (dgDocument.Columns[iColumnIndex].SortExpression == SortFieldName)
                    {
                        e.Item.Cells[iColumnIndex].Controls.Add(new LiteralControl("&nbsp;<img src='" + sImageURL + "'>"));
                        break;
                    }

                }
            }
        }

        protected void dgDocument_SortCommand(object source, DataGridSortCommandEventArgs e)
        {

            // Clicking the column that is already sorted flips the direction; clicking a different
            // column starts it ascending. The new field is stored afterwards, so the comparison
            // sees the previous one.
            if (SortFieldName != string.Empty)
            {
                if (SortFieldName == e.SortExpression)
                {
                    if (SortFieldDirection == "ASC")
                        SortFieldDirection = "DESC";
                    else
                        SortFieldDirection = "ASC";
                }
                else
                {
                    SortFieldDirection = "ASC";
                }
            }
            SortFieldName = e.SortExpression;

            // Returns to the first page, since the old page index has no meaning under the new
            // ordering.
            dgDocument.CurrentPageIndex = 0;
            BindData();
        }


        #endregion

        #region Public Methods

        protected void BindData()
        {
            // Starts by making the grid and both pager tables visible; the empty-result branches
            // below hide them again and show lblDocument instead.
            lblDocument.Visible = false;
            dgDocument.Visible = true;
            tbNav1.Visible = true;
            tbNav2.Visible = true;

            int totalRecords = 0;

            ArrayList alUsers = null;

            // A sorted list needs all the users; the page shown is taken from them once sorted.
            bool bSorted = !string.IsNullOrEmpty(SortFieldName);
            // Unsorted requests ask the user store for just the current page. Sorted requests ask
            // for page 0 with int.MaxValue as the size, so every matching user comes back and can
            // be sorted here.
            int iPageIndex = bSorted ? 0 : dgDocument.CurrentPageIndex, iPageSize = bSorted ? int.MaxValue : dgDocument.PageSize;

            if (UserLetterFilter == "")
            {
                alUsers = DotNetNuke.Entities.Users.UserController.GetUsers(PortalID, false, iPageIndex,
                                                                                          iPageSize, ref totalRecords);
            }
            else
            { 
                // The filter letter is sent with a trailing "%" wildcard, so it matches user names
                // that start with it.
                alUsers = DotNetNuke.Entities.Users.UserController.GetUsersByUserName(PortalID, false, UserLetterFilter + "%",
                                                                                          iPageIndex, iPageSize, ref totalRecords);
 

            }

            if (bSorted)
            {
                // Sorts by the UserInfo property whose name is the column's SortExpression,
                // compared as text with current-culture, case-insensitive ordering. It then takes
                // the current page: for example, page index 2 with size 10 skips 20 users and
                // keeps the next 10.
                System.Reflection.PropertyInfo oSortProperty = typeof(UserInfo).GetProperty(SortFieldName);
                Func<UserInfo, string> fSortKey = u => Convert.ToString(oSortProperty.GetValue(u, null));
                IEnumerable<UserInfo> oSorted = SortFieldDirection == "DESC" ? alUsers.Cast<UserInfo>().OrderByDescending(fSortKey, StringComparer.CurrentCultureIgnoreCase) : alUsers.Cast<UserInfo>().OrderBy(fSortKey, StringComparer.CurrentCultureIgnoreCase);
                alUsers = new ArrayList(oSorted.Skip(dgDocument.CurrentPageIndex * dgDocument.PageSize).Take(dgDocument.PageSize).ToList());
            }


            // totalRecords, filled by the user query, becomes the grid's virtual count;
            // TotalPages, LastPageIndex and the pager all read it from there.
            dgDocument.VirtualItemCount = totalRecords;

            if (dgDocument.VirtualItemCount > 0)
            {
                // A positive total with an empty page (e.g. an index past the end) is treated the
                // same as no records.
                if (alUsers.Count > 0)
                {

                    dgDocument.DataSource = alUsers;
                    // DataKeyField "UserID" keys each grid row by the user's id.
                    dgDocument.DataKeyField = "UserID";
                    dgDocument.DataBind();

                    // The pager and statistics are refreshed only after a successful bind, because
                    // both depend on the new VirtualItemCount and CurrentPageIndex.
                    SetupNavigationPager();
                    SetupNavigationStatistics();
                }
                else
                {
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
        #endregion

        #region HTML Helper
        protected string GetUserLetterFilterURL(object oUserLetterFilter, object oCurrentPageIndex)
        {


            // Both arguments arrive as objects from data binding and are cast straight to string.
            // The result is the current raw URL with "xsulf" and "xscpi" set to the given letter
            // and page.
            string sUserLetterFilter = (string)oUserLetterFilter;
            string sCurrentPageIndex = (string)oCurrentPageIndex;

            string sParams = "xsulf=" + sUserLetterFilter + "&xscpi=" + sCurrentPageIndex;

            string sRawUrl = Request.RawUrl;

            // The pattern matches from the separator before "xsulf=" through the value of the
            // following "xscpi" parameter. The replacements therefore assume the two parameters
            // appear together and in that order.
            string sRegexPattern = @"[\?|\&]xsulf=.*?&xscpi=.[^&]*";

            System.Text.RegularExpressions.Regex oRegexp = new System.Text.RegularExpressions.Regex(sRegexPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);
            //some common sense required here - assume that there will not be multiple parameters with the same name

            if (sRawUrl.IndexOf("?xsulf=") > 0)
            {
                // The replacement keeps the separator that was already there: "?" when xsulf came
                // first in the query, "&" otherwise.
                sParams = "?" + sParams;
                sRawUrl = oRegexp.Replace(sRawUrl, sParams);
            }
            else if (sRawUrl.IndexOf("&xsulf=") > 0)
            {
                sParams = "&" + sParams;
                sRawUrl = oRegexp.Replace(sRawUrl, sParams);
            }
            else if (sRawUrl.IndexOf("?") < 0)
            {
                // A URL without a query gets one, e.g. "/Default.aspx" becomes
                // "/Default.aspx?xsulf=B&xscpi=0"; a URL that already has a query gets the pair
                // appended with "&".
                sRawUrl = sRawUrl + "?" + sParams;
            }
            else 
            {
                sRawUrl = sRawUrl + "&" + sParams;
            }
            return sRawUrl;
        }
        #endregion

    }
}
