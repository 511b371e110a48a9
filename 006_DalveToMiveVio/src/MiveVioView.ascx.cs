using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using DotNetNuke.Common;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Security;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// The library's page, only as far as its controls and pop-ups need one: it sets the library's
	/// user and folders for the request (XSSecurity), makes the root folder on first use, lists the
	/// documents of a folder or a category with their download links (a folder view or category view
	/// is logged for the statistics) and offers to track each, holds the upload pane (XSUploadDocument,
	/// opened by an Anthem callback from JavaScripts/xsutils.js) with the status element the uploader
	/// writes to, and offers the statistics and tracking views in its menu.
	/// </summary>
	public abstract class MiveVioView : PortalModuleBase, IActionable
	{
		#region Controls
		protected DropDownList cboFolder;
		protected DropDownList cboCategory;
		protected HtmlGenericControl spnStatus;
		protected XSUploadDocument xsUploadDocument;
		protected HtmlAnchor cmdUpload;
		protected Repeater repDocuments;
		protected Label lblNoDocuments;
		protected HtmlGenericControl divXSDetail;
		#endregion

		protected bool bTrackDoc;
		protected string sTrackText;

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent()
		{
			cboFolder.SelectedIndexChanged += new EventHandler(cboFolder_SelectedIndexChanged);
			cboCategory.SelectedIndexChanged += new EventHandler(cboCategory_SelectedIndexChanged);
			repDocuments.ItemCommand += new RepeaterCommandEventHandler(repDocuments_ItemCommand);
			Load += new EventHandler(Page_Load);
		}
		#endregion

		#region Events
		private void Page_Load(object sender, EventArgs e)
		{
			try
			{
				SetupLibrary();
				xsUploadDocument.StatusID = spnStatus.ClientID;
				Page.ClientScript.RegisterClientScriptInclude(GetType(), "xsutils", ResolveUrl("JavaScripts/xsutils.js"));
				if (!Page.IsPostBack)
				{
					BindFolders();
					BindData(true);
				}
			}
			catch (Exception exc)
			{
				Exceptions.ProcessModuleLoadException(this, exc);
			}
		}

		private void cboFolder_SelectedIndexChanged(object sender, EventArgs e)
		{
			cboCategory.SelectedIndex = 0;
			BindData(true);
		}

		private void cboCategory_SelectedIndexChanged(object sender, EventArgs e)
		{
			BindData(true);
		}

		private void repDocuments_ItemCommand(object source, RepeaterCommandEventArgs e)
		{
			new MiveVioController().InsertDocumentTrack(int.Parse((string)e.CommandArgument), UserId);
			BindData(false);
		}
		#endregion

		#region Helper Functions
		/// <summary>
		/// The user and folders of the library for this request; the root folder (settings
		/// xsdl_RootFolderMode "P" and xsdl_RootFolderPath below the portal's folder) is made on
		/// first use, open to all users for viewing and to registered users for adding.
		/// </summary>
		private void SetupLibrary()
		{
			ModuleController oModuleController = new ModuleController();
			Hashtable oSettings = oModuleController.GetModuleSettings(ModuleId);
			string sRootFolderPath = (string)oSettings["xsdl_RootFolderPath"];
			if (sRootFolderPath == null || sRootFolderPath == string.Empty)
			{
				sRootFolderPath = new DirectoryInfo(Path.Combine(PortalSettings.HomeDirectoryMapPath, "Documents")).FullName;
				oModuleController.UpdateModuleSetting(ModuleId, "xsdl_RootFolderMode", "P");
				oModuleController.UpdateModuleSetting(ModuleId, "xsdl_RootFolderPath", sRootFolderPath);
			}

			XSSecurity.PortalRootFolder = PortalSettings.HomeDirectoryMapPath.TrimEnd('\\', '/');
			XSSecurity.SecureFiles = string.Equals((string)oSettings["xsdl_SecureFiles"], "True", StringComparison.OrdinalIgnoreCase);
			XSSecurity.UserId = UserId;
			XSSecurity.UserName = UserInfo.Username;
			XSSecurity.UserFullName = UserInfo.Profile.FullName;
			XSSecurity.UserRoles = UserInfo.Roles;
			XSSecurity.UserAdministratorRoleName = PortalSettings.AdministratorRoleName;
			XSSecurity.UserIsSuperUser = UserInfo.IsSuperUser;

			MiveVioController oController = new MiveVioController();
			if (oController.SelectFolderRoot(PortalId) == null)
			{
				Directory.CreateDirectory(sRootFolderPath);
				int iRootFolderId = oController.InsertFolder(-1, new DirectoryInfo(sRootFolderPath).Name, sRootFolderPath, false, false, "", PortalId);
				oController.UpdateFolderDNNRoleAssoc(iRootFolderId, "All Users|1|0|0|0|0|0|0|0|0|0;Registered Users|1|1|0|0|1|0|0|1|1|1");
				oController.FolderRebuild(PortalId);
			}
		}

		private void BindFolders()
		{
			ArrayList arrFolders = new MiveVioController().SelectFolderAll(true, PortalId);
			foreach (MiveVioInfoFolder oFolder in arrFolders)
			{
				for (int i = 1; i < oFolder.FolderLevel; i++)
					oFolder.FolderName = "... " + oFolder.FolderName;
			}
			cboFolder.DataSource = arrFolders;
			cboFolder.DataBind();
			// xsfid opens a folder (a search result, the return after an upload)
			if (cboFolder.Items.FindByValue(Request.QueryString["xsfid"] ?? "") != null)
				cboFolder.SelectedValue = Request.QueryString["xsfid"];

			ArrayList arrCategories = new MiveVioController().SelectCategoryAll(true, PortalId);
			foreach (MiveVioInfoCategory oCategory in arrCategories)
			{
				for (int i = 1; i < oCategory.CategoryLevel; i++)
					oCategory.CategoryName = "... " + oCategory.CategoryName;
			}
			cboCategory.Items[0].Text = Localization.GetString("cboCategory", LocalResourceFile);
			cboCategory.DataSource = arrCategories;
			cboCategory.DataBind();
		}

		/// <summary>
		/// The documents of the chosen category, or else of the chosen folder, when the user may
		/// view it; bLogView logs the view for the folder or category statistics.
		/// </summary>
		private void BindData(bool bLogView)
		{
			int iFolderId = cboFolder.SelectedValue == string.Empty ? -1 : int.Parse(cboFolder.SelectedValue);
			bool bIsFolder = cboCategory.SelectedValue == string.Empty;
			int iId = bIsFolder ? iFolderId : int.Parse(cboCategory.SelectedValue);
			Hashtable oRights = bIsFolder ? XSSecurity.GetUserFolderSecurity(iId) : XSSecurity.GetUserCategorySecurity(iId);
			bool bView = oRights != null && (bool)oRights["view"];
			bTrackDoc = bView && UserId >= 0 && (bool)(oRights["trackdoc"] ?? true);
			sTrackText = Localization.GetString("cmdTrack", LocalResourceFile);
			cmdUpload.Visible = bIsFolder && oRights != null && (bool)oRights["adddoc"];
			cmdUpload.InnerText = Localization.GetString("cmdUpload", LocalResourceFile);
			cmdUpload.Attributes["onclick"] = "xsUploadDocument(" + iFolderId + ");return false;";
			MiveVioController oController = new MiveVioController();
			ArrayList arrDocuments = bView ? oController.SelectDocumentPaging(iId, "DocumentName ASC", 1, int.MaxValue, bIsFolder, false, UserId) : new ArrayList();
			if (bView && bLogView && bIsFolder)
				oController.InsertFolderStats(iId, TabModuleId, UserId, UserInfo.Profile.FullName);
			else if (bView && bLogView)
				oController.InsertCategoryStats(iId, TabModuleId, UserId, UserInfo.Profile.FullName);
			repDocuments.DataSource = arrDocuments;
			repDocuments.DataBind();
			lblNoDocuments.Text = Localization.GetString("lblNoDocuments", LocalResourceFile);
			lblNoDocuments.Visible = arrDocuments.Count == 0;
		}

		/// <summary>
		/// The address of the download pop-up for a document of the list.
		/// </summary>
		protected string GetDownloadUrl(object oDataItem)
		{
			MiveVioInfoDocument oDocument = (MiveVioInfoDocument)oDataItem;
			StringBuilder sUrl = new StringBuilder(ResolveUrl("Components/FileDownloader/XSFileDownloaderPage.aspx"));
			sUrl.Append("?tabid=" + TabId + "&xstid=" + TabId + "&xspid=" + PortalId + "&xstmid=" + TabModuleId);
			sUrl.Append("&xsdid=" + oDocument.DocumentId + "&xsift=true");
			sUrl.Append("&xsmcs=" + HttpUtility.UrlEncode(ModulePath) + "&xslrf=" + HttpUtility.UrlEncode(LocalResourceFile));
			sUrl.Append("&xscl=" + System.Threading.Thread.CurrentThread.CurrentCulture.Name);
			sUrl.Append("&xshfp=" + HttpUtility.UrlEncode(Convert.ToBase64String(Encoding.UTF8.GetBytes(XSSecurity.PortalRootFolder))));
			sUrl.Append("&xsuarn=" + HttpUtility.UrlEncode(PortalSettings.AdministratorRoleName));
			return sUrl.ToString();
		}
		#endregion

		#region Optional Interfaces
		public ModuleActionCollection ModuleActions
		{
			get
			{
				ModuleActionCollection oActions = new ModuleActionCollection();
				string sModule = "mid=" + ModuleId;
				oActions.Add(GetNextActionID(), Localization.GetString("actionStatsDoc.Text", LocalResourceFile), ModuleActionType.AddContent, "", "", Globals.NavigateURL(TabId, "statsdoc", sModule), false, SecurityAccessLevel.Edit, true, false);
				oActions.Add(GetNextActionID(), Localization.GetString("actionStatsFol.Text", LocalResourceFile), ModuleActionType.AddContent, "", "", Globals.NavigateURL(TabId, "statsfol", sModule), false, SecurityAccessLevel.Edit, true, false);
				oActions.Add(GetNextActionID(), Localization.GetString("actionStatsCat.Text", LocalResourceFile), ModuleActionType.AddContent, "", "", Globals.NavigateURL(TabId, "statscat", sModule), false, SecurityAccessLevel.Edit, true, false);
				oActions.Add(GetNextActionID(), Localization.GetString("actionTrack.Text", LocalResourceFile), ModuleActionType.AddContent, "", "", Globals.NavigateURL(TabId, "track", sModule), false, SecurityAccessLevel.View, UserId >= 0, false);
				return oActions;
			}
		}
		#endregion
	}
}
