/*
 * Receives an uploaded file through either a plain HtmlInputFile or a NeatUpload InputFile with
 * progress bar, chosen by a query-string flag. It checks the user's folder permission and the
 * module's extension list, stores the file under the folder's path or the shared moderation path,
 * and records it through MiveVioController as a document or a moderation submission. Request
 * parameters are read lazily through cached properties, and Page_Load copies them into static
 * XSSecurity members before SetupUI builds the localized form and before the click handler uses
 * XSSecurity. The two SaveFile overloads differ only in where the bytes come from; for a checked
 * unzip box and a .zip name, UnzipFile creates folders from the archive in one pass and extracts
 * files in a second. Outcomes, including errors turned into a status-bar script, go back to the
 * host through FileUploaderExecuted.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Users;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;

using System.Collections;
using ICSharpCode.SharpZipLib.Zip;
using DotNetNuke.Entities.Portals;
using DalveTo.XSWebDav;
using Brettle.Web.NeatUpload;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// XSFileUploader form in Document Library Module
	/// Used to add version to an existing file or a brand new one.
	/// Supports normal or CRAZY BIG file upload with progress bar.
	/// </summary>
	public class XSFileUploader : System.Web.UI.UserControl
	{
		#region LocalResourceFile

		private string LocalResourceFile
		{
			get
			{
				// Appends the resource folder to the control path passed in xsmcs; with no xsmcs
				// value the result is the bare relative path "App_LocalResources/MiveVio", so
				// every Localization.GetString call in this control depends on that query value.
				return this.ModuleControlSrc + "App_LocalResources/MiveVio";
			}
		}

		#endregion

		#region Parameters From QueryString

		/// <summary>
		/// Int32.MinValue marks "not read yet"; a missing or unparsable xsmid leaves it there, so
		/// the parse is attempted again on every access.
		/// </summary>
		private int _iModuleId = Int32.MinValue;
		public int ModuleId
		{
			get
			{
				if( _iModuleId == Int32.MinValue && this.Page.Request.QueryString[ "xsmid" ] != null )
				{
					try
					{
						// Unlike xsdid, xsfid and xspid, this value is URL-decoded before parsing.
						// It selects the module settings read in SaveFile and UnzipFile and is
						// passed to SaveVersion.
						_iModuleId = Int32.Parse( Server.UrlDecode( this.Page.Request.QueryString[ "xsmid" ] ) );
					}
					catch
					{
						_iModuleId = Int32.MinValue;
					}
				}
				return _iModuleId;
			}
		}

		private string _sModuleControlSrc = "";
		public string ModuleControlSrc
		{
			get
			{
				// An empty string doubles as "not read", so an empty xsmcs value is looked up
				// again on each access and stays empty.
				if( _sModuleControlSrc == "" && this.Page.Request.QueryString[ "xsmcs" ] != null )
				{
					try
					{
						_sModuleControlSrc = Server.UrlDecode( this.Page.Request.QueryString[ "xsmcs" ] );
					}
					catch
					{
						_sModuleControlSrc = "";
					}
				}
				return _sModuleControlSrc;
			}
		}

		private int _iDocumentID = -1;
		public int DocumentID
		{
			get
			{
				// -1 serves both as "not read" and as the result for a missing or non-numeric
				// xsdid; the value is parsed as is, without URL decoding.
				if( _iDocumentID == -1 && this.Page.Request.QueryString[ "xsdid" ] != null )
				{
					try
					{
						_iDocumentID = Int32.Parse( this.Page.Request.QueryString[ "xsdid" ] );
					}
					catch
					{
						_iDocumentID = -1;
					}
				}
				return _iDocumentID;
			}
		}

		private int _iFolderID = -1;
		public int FolderID
		{
			get
			{
				// FolderID is the target of the upload: it drives the permission check, the
				// moderation lookup, the folder path and every single-file insert, and is the
				// fallback folder for extracted files whose directory has no known id. A missing
				// or invalid xsfid gives -1.
				if( _iFolderID == -1 && this.Page.Request.QueryString[ "xsfid" ] != null )
				{
					try
					{
						_iFolderID = Int32.Parse( this.Page.Request.QueryString[ "xsfid" ] );
					}
					catch
					{
						_iFolderID = -1;
					}
				}
				return _iFolderID;
			}
		}

		private string _sLocale = "";
		public string Locale
		{
			get
			{
				// The locale string is handed to CultureInfo in SetupUI; when xscl is absent it
				// stays "", which CultureInfo maps to the invariant culture.
				if( _sLocale == "" && this.Page.Request.QueryString[ "xscl" ] != null )
				{
					try
					{
						_sLocale = Server.UrlDecode( this.Page.Request.QueryString[ "xscl" ] );
					}
					catch
					{
						_sLocale = "";
					}
				}
				return _sLocale;
			}
		}

		private int _iPortalID = -1;
		public int PortalID
		{
			get
			{
				// PortalID scopes the portal lookup, the user lookups, the role list and the
				// folder queries; it is -1 when xspid is missing or not an integer.
				if( _iPortalID == -1 && this.Page.Request.QueryString[ "xspid" ] != null )
				{
					try
					{
						_iPortalID = Int32.Parse( this.Page.Request.QueryString[ "xspid" ] );
					}
					catch
					{
						_iPortalID = -1;
					}
				}
				return _iPortalID;
			}
		}

		private string _sStatusBarId = "";
		public string StatusBarId
		{
			get
			{
				// Names the element in the parent window that the error script in cmdUpload_Click
				// writes into; it goes through EscapeJs before being placed in that script.
				if( _sStatusBarId == "" && this.Page.Request.QueryString[ "xssbid" ] != null )
				{
					try
					{
						_sStatusBarId = Server.UrlDecode( this.Page.Request.QueryString[ "xssbid" ] );
					}
					catch
					{
						_sStatusBarId = "";
					}
				}
				return _sStatusBarId;
			}
		}

		private bool _bSecureFiles = false;
		public bool SecureFiles
		{
			get
			{
				// Boolean.Parse accepts only "true" or "false" in any case, surrounding spaces
				// allowed; anything else is caught and gives false. Since false is also the "not
				// read" marker, a false result is parsed again on each access.
				if( _bSecureFiles == false && this.Page.Request.QueryString[ "xsadd" ] != null )
				{
					try
					{
						_bSecureFiles = Boolean.Parse( this.Page.Request.QueryString[ "xsadd" ] );
					}
					catch
					{
						_bSecureFiles = false;
					}
				}
				return _bSecureFiles;
			}
		}

		private string _sPortalRootFolder = "";
		public string PortalRootFolder
		{
			get
			{
				if( _sPortalRootFolder == "" )
				{
					try
					{
						// Takes the portal home directory and trims any trailing \ or / so the
						// value ends at the folder name; if the portal cannot be loaded the catch
						// leaves "" and the lookup is retried next time.
						_sPortalRootFolder = new PortalController().GetPortal( this.PortalID ).HomeDirectoryMapPath.TrimEnd( '\\', '/' );
					}
					catch
					{
						_sPortalRootFolder = "";
					}
				}
				return _sPortalRootFolder;
			}
		}

		private int _iUserId = -1;
		public int UserID
		{
			get
			{
				// Only authenticated requests are looked up; anonymous users keep -1. UserName and
				// UserFullName below each repeat the same GetUserByName call, and any failure
				// there falls back to "" in the same way.
				if( _iUserId == -1 && this.Page.User.Identity.IsAuthenticated )
				{
					try
					{
						_iUserId = UserController.GetUserByName( this.PortalID, this.Page.User.Identity.Name, false ).UserID;
					}
					catch
					{
						_iUserId = -1;
					}
				}
				return _iUserId;
			}
		}

		private string _sUserName = "";
		public string UserName
		{
			get
			{
				if( _sUserName == "" && this.Page.User.Identity.IsAuthenticated )
				{
					try
					{
						_sUserName = UserController.GetUserByName( this.PortalID, this.Page.User.Identity.Name, false ).Username;
					}
					catch
					{
						_sUserName = "";
					}
				}
				return _sUserName;
			}
		}

		private string _sUserFullName = "";
		public string UserFullName
		{
			get
			{
				if( _sUserFullName == "" && this.Page.User.Identity.IsAuthenticated )
				{
					try
					{
						_sUserFullName = UserController.GetUserByName( this.PortalID, this.Page.User.Identity.Name, false ).Profile.FullName;
					}
					catch
					{
						_sUserFullName = "";
					}
				}
				return _sUserFullName;
			}
		}

		private bool _bBigUploads = false;
		public bool BigUploads
		{
			get
			{
				if( _bBigUploads == false && this.Page.Request.QueryString[ "xsbu" ] != null )
				{
					try
					{
						// xsbu chooses the NeatUpload input with progress bar over the plain file
						// input; SetupUI and cmdUpload_Click both branch on it on the postback, so
						// it decides which input is checked and which SaveFile overload runs.
						_bBigUploads = Boolean.Parse( this.Page.Request.QueryString[ "xsbu" ] );
					}
					catch
					{
						_bBigUploads = false;
					}
				}
				return _bBigUploads;
			}
		}

		#endregion

		#region UI control

		/// <summary>
		/// Standard input of type file
		/// used by the browser
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputFile filFileUpload;

		/// <summary>
		/// Document file caption 
		/// </summary>
		protected System.Web.UI.WebControls.Label	lblDocumentFile;

		/// <summary>
		/// Upload button
		/// </summary>
		protected System.Web.UI.WebControls.LinkButton cmdUpload;

		/// <summary>
		/// Cancel button
		/// </summary>
		protected System.Web.UI.WebControls.LinkButton cmdCancel;
		
		/// <summary>
		/// XSHelp controlo for Document file
		/// </summary>
		protected XSHelp		   hlpDocumentFile;

		/// <summary>
		/// XSHelp control for Unzip file
		/// </summary>
		protected XSHelp		   hlpDocumentUnzip;

		/// <summary>
		/// Unzip file checkbox
		/// </summary>
		protected System.Web.UI.WebControls.Label    lblDocumentUnzip;

		/// <summary>
		/// Unzip file checkbox control
		/// </summary>
		protected System.Web.UI.WebControls.CheckBox chxDocumentUnzip;

		/// <summary>
		/// XSHelp for overwrite file flag control
		/// </summary>
		protected XSHelp		   hlpDocumentOverwrite;

		/// <summary>
		/// Overwrite file checkbox 
		/// </summary>
		protected System.Web.UI.WebControls.Label	lblDocumentOverwrite;

		/// <summary>
		/// Overwrite file flag checkbox control
		/// </summary>
		protected System.Web.UI.WebControls.CheckBox chxDocumentOverwrite;

		/// <summary>
		/// Big file upload control
		/// </summary>
		protected Brettle.Web.NeatUpload.InputFile filFileUpload1;

		/// <summary>
		/// Progress bart used for
		/// big file upload
		/// </summary>
		protected Brettle.Web.NeatUpload.ProgressBar progressBarId;

		/// <summary>
		/// file form depending
		/// on standard or big
		/// file upload
		/// </summary>
		protected System.Web.UI.WebControls.Panel pnStandardFileUpload;

		/// <summary>
		/// file form depending
		/// on standard or big
		/// file upload
		/// </summary>
		protected System.Web.UI.WebControls.Panel pnBigFileUpload;

		/// <summary>
		/// no progress bar for
		/// normal upload
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlTableRow trNoProgressBar;

		/// <summary>
		/// normal or big file upload
		/// flags progress bar layout.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlTableRow trProgressBar;

		/// <summary>
		/// XSHelp for progress
		/// bar row
		/// </summary>
		protected XSHelp		   hlpUploadProgress;

		/// <summary>
		/// progress bar caption
		/// </summary>
		protected System.Web.UI.WebControls.Label	lblUploadProgress;

		#endregion

		#region Event Declaration and Definition

		/// <summary>
		/// Raised when an upload finishes, when it fails (with the error script in JavaScript) and
		/// on cancel with default arguments; each raise checks for subscribers first, and with none
		/// the upload still happens but nothing is reported back.
		/// </summary>
		public event EventHandler FileUploaderExecuted;

		#endregion

		#region Page Event Handlers

		/// <summary>
		/// Event used to serialize the status information
		/// accross the document library components.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Copies request values into the static XSSecurity members first; Load runs before
			// postback event handlers in the page lifecycle, so these values are in place when
			// cmdUpload_Click calls XSSecurity.
			XSSecurity.SecureFiles = this.SecureFiles;
			XSSecurity.PortalRootFolder = this.PortalRootFolder;
			XSSecurity.UserId = this.UserID;
			// Roles are fetched for UserID, which is -1 for an anonymous request.
			XSSecurity.UserRoles = new DotNetNuke.Security.Roles.RoleController().GetRolesByUser( this.UserID, this.PortalID );
			XSSecurity.UserAdministratorRoleName = new PortalController().GetPortal( this.PortalID ).AdministratorRoleName;

			// SetupUI runs on every request, postbacks included, so labels, the confirm script and
			// the progress trigger are set up again each time.
			SetupUI();
		}

		/// <summary>
		///	Build the form
		/// </summary>
		private void SetupUI()
		{
			// The culture named by Locale becomes the current thread culture before any text is
			// localized; a name CultureInfo does not know raises an exception out of Page_Load.
			System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo( this.Locale );

			MiveVioController objMiveVioController = new MiveVioController();
			// The moderation flag is read once here and used for both the unzip checkbox and the
			// confirm prompt below.
			bool bIsFolderModerate = objMiveVioController.SelectFolderModerate( this.FolderID, this.PortalID );

			this.lblDocumentFile.Text = Localization.GetString( "lblDocumentFile.Text", this.LocalResourceFile );
			this.hlpDocumentFile.HelpText = Localization.GetString( "hlpDocumentFile.Help", this.LocalResourceFile );
			this.hlpDocumentFile.ImagePath = this.ResolveUrl( Localization.GetString( "xsHelp.ImageUrl", this.LocalResourceFile ) );

			this.lblDocumentUnzip.Text = Localization.GetString( "lblDocumentUnzip.Text", this.LocalResourceFile );
			this.hlpDocumentUnzip.HelpText = Localization.GetString( "hlpDocumentUnzip.Help", this.LocalResourceFile );
			this.hlpDocumentUnzip.ImagePath = this.ResolveUrl( Localization.GetString( "xsHelp.ImageUrl", this.LocalResourceFile ) );
			if( bIsFolderModerate )
			{
				// Unzip is not offered for moderated folders; SaveFile also declines to extract a
				// zip into a moderated folder and shows an alert instead.
				this.chxDocumentUnzip.Enabled = false;
			}

			this.lblDocumentOverwrite.Text = Localization.GetString( "lblDocumentOverwrite.Text", this.LocalResourceFile );
			this.hlpDocumentOverwrite.HelpText = Localization.GetString( "hlpDocumentOverwrite.Help", this.LocalResourceFile );
			this.hlpDocumentOverwrite.ImagePath = this.ResolveUrl( Localization.GetString( "xsHelp.ImageUrl", this.LocalResourceFile ) );

			this.lblUploadProgress.Text = Localization.GetString( "lblUploadProgress.Text", this.LocalResourceFile );
			this.hlpUploadProgress.HelpText = Localization.GetString( "hlpUploadProgress.Help", this.LocalResourceFile );
			this.hlpUploadProgress.ImagePath = this.ResolveUrl( Localization.GetString( "xsHelp.ImageUrl", this.LocalResourceFile ) );

			this.cmdCancel.Text = Localization.GetString( "cmdCancel", this.LocalResourceFile );
			this.cmdUpload.Text = Localization.GetString( "cmdUpdate", this.LocalResourceFile );

			if( bIsFolderModerate )
			{
				String strButtonOnClick;
				// Builds an onclick body that asks for confirmation; returning false from it keeps
				// the button from posting back, so a moderated upload starts only after the user
				// agrees.
				strButtonOnClick = "\tif ( confirm('" + Localization.GetString( "uploadModerateFolConfirm", this.LocalResourceFile ) + "') ){";
				strButtonOnClick += "\t\t\treturn true;";
				strButtonOnClick += "\t\t} else{";
				strButtonOnClick += "\t\t\treturn false";
				strButtonOnClick += "\t\t}";

				// Any onclick already on the button is removed first so only the confirmation
				// script is set.
				this.cmdUpload.Attributes.Remove( "onclick" ); 
				this.cmdUpload.Attributes.Add( "onclick", strButtonOnClick ); 
			}

			// Exactly one input panel and one progress row are shown: big mode shows the
			// NeatUpload input and the progress row, standard mode the plain input and the row
			// without a bar.
			if( this.BigUploads == true )
			{
				this.pnBigFileUpload.Visible = true;
				this.pnStandardFileUpload.Visible = false;
				this.trProgressBar.Visible = true;
				this.trNoProgressBar.Visible = false;

				// Registers cmdUpload as a trigger of the progress bar so that a submit through
				// this button is the one the bar follows.
				this.progressBarId.AddTrigger( this.cmdUpload );
			}
			else
			{
				this.pnBigFileUpload.Visible = false;
				this.pnStandardFileUpload.Visible = true;
				this.trProgressBar.Visible = false;
				this.trNoProgressBar.Visible = true;
			}

		}

		/// <summary>
		/// OnInit event (from CodeGen, v.2.1)
		/// </summary>
		protected override void OnInit( EventArgs e)
		{
			// Handlers are wired before base.OnInit so Load and the button clicks are already
			// subscribed when the page raises them.
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// InitializeComponent
		/// Required method for Designer support, used with CodeGen Visual Studio Add-in able to edit VCs also.										
		/// </summary>
		private void InitializeComponent() 
		{
			this.cmdUpload.Click += new System.EventHandler(this.cmdUpload_Click);
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		#endregion

		#region Buttons Event Handlers

		private void cmdUpload_Click(object sender, System.EventArgs e)
		{
			// Nothing selected returns quietly: no file is written and FileUploaderExecuted is not
			// raised. Big mode asks the NeatUpload input, standard mode checks for an empty posted
			// file name.
			if( this.BigUploads == true )
			{
				if( this.filFileUpload1.HasFile == false )
				{
					return;
				}
			}
			else
			{
				if( this.filFileUpload.PostedFile.FileName == "" )
				{
					return;
				}
			}

			try
			{
				string strFolderPath = String.Empty;

				MiveVioController objMiveVioController = new MiveVioController();
				bool bIsFolderModerate = false;

				// Folder permissions come back as a Hashtable; a null table or a false "adddoc"
				// entry throws the localized error, which the catch below turns into the
				// status-bar script.
				Hashtable htSecurity = XSSecurity.GetUserFolderSecurity( this.FolderID );
				if( htSecurity == null || !(bool)htSecurity[ "adddoc" ] )
				{
					throw ( new Exception( Localization.GetString( "errorAddSecurity", this.LocalResourceFile ) ) );
				}

				// Moderation is read again at click time rather than taken from SetupUI, and
				// decides where the file is stored.
				bIsFolderModerate = objMiveVioController.SelectFolderModerate( this.FolderID, this.PortalID );

				if( !bIsFolderModerate )
				{
					// Unmoderated uploads go to the folder's own path; moderated ones all go to
					// the single ModerateFolderPath.
					strFolderPath = XSSecurity.GetFolderPath( this.FolderID );
				}
				else
				{
					strFolderPath = XSSecurity.ModerateFolderPath;
				}

				// fiPostedFile stays null in big mode; every later use of it sits behind a
				// BigUploads check.
				HttpPostedFile fiPostedFile = null;
				if( this.BigUploads == false )
				{
					fiPostedFile = this.filFileUpload.PostedFile;
				}

				// The big overload reads from filFileUpload1, the other from the posted file; both
				// apply the same rules and return the ids and script used below.
				XSFileUploaderParameters objXSFileUploaderParameters = this.BigUploads ? SaveFile( strFolderPath, bIsFolderModerate ) : SaveFile( strFolderPath, fiPostedFile, bIsFolderModerate );

				if( FileUploaderExecuted != null )
				{
					// Strips any client path: backslashes become slashes and the name after the
					// last slash is kept. For "C:\docs\report.pdf" the last slash is at index 7,
					// so the 10 characters from index 8 give "report.pdf"; a name without a slash
					// gives -1 and is kept whole.
					int iLastBackSlash = this.BigUploads ? filFileUpload1.FileName.Replace( @"\", "/" ).LastIndexOf( @"/" ) : fiPostedFile.FileName.Replace( @"\", "/" ).LastIndexOf( @"/" );
					string sFileNameClient = this.BigUploads ? this.filFileUpload1.FileName.Substring( iLastBackSlash + 1, this.filFileUpload1.FileName.Length - iLastBackSlash - 1 ) : fiPostedFile.FileName.Substring( iLastBackSlash + 1, fiPostedFile.FileName.Length - iLastBackSlash - 1 );

					// Rebuilds the stored path the same way SaveFile does, so File.Exists below
					// looks at the file just saved.
					string sFilePath = strFolderPath + @"\" + XSSecurity.GetFileNameInternal( sFileNameClient );

					XSFileUploaderExecutedEventArgs objMiveVioControlExecutedEventArgs = new XSFileUploaderExecutedEventArgs();

					// With unzip checked, properties are offered only for a single non-zip file
					// still on disk. An extracted zip was deleted by SaveFile, so File.Exists
					// fails and the default event arguments stay in place.
					if( this.chxDocumentUnzip.Checked )
					{
						if( System.IO.File.Exists( sFilePath ) )
						{
							if( System.IO.Path.GetExtension( sFilePath ).ToLower() == ".zip" )
							{
								//Zip file, no document properties to show
								objMiveVioControlExecutedEventArgs.ShowDocumentProperties = false;
							}
							else
							{
								// Only this branch of the unzip case sets IsFolderModerated.
								objMiveVioControlExecutedEventArgs.ShowDocumentProperties = true;
								objMiveVioControlExecutedEventArgs.IsFolderModerated = bIsFolderModerate;
							}
						}
					}
					else
					{
						//If already exists or just uploaded
						if( objXSFileUploaderParameters.DocumentId != -1 || objXSFileUploaderParameters.DocumentsIds.Count > 0 )
						{
							// A DocumentId other than -1, or any ids from an archive, count as a
							// stored document and ask the host to show its properties.
							objMiveVioControlExecutedEventArgs.ShowDocumentProperties = true;
						}
						else
						{
							//New file added, no document properties to show
							objMiveVioControlExecutedEventArgs.ShowDocumentProperties = false;
						}
						// Without unzip, the moderation flag is reported whichever branch ran.
						objMiveVioControlExecutedEventArgs.IsFolderModerated = bIsFolderModerate;
					}

					// Properties mode passes the single id; otherwise the list of extracted ids is
					// passed, or null when none were stored.
					if( objMiveVioControlExecutedEventArgs.ShowDocumentProperties == true )
					{
						objMiveVioControlExecutedEventArgs.DocumentId = objXSFileUploaderParameters.DocumentId;
					}
					else
					{
						if( objXSFileUploaderParameters.DocumentsIds.Count > 0 )
						{
							objMiveVioControlExecutedEventArgs.DocumentIds = objXSFileUploaderParameters.DocumentsIds;
						}
						else
						{
							objMiveVioControlExecutedEventArgs.DocumentIds = null;
						}
					}

					// Carries the tree-update calls that UnzipFile appends for each folder it
					// creates.
					objMiveVioControlExecutedEventArgs.JavaScript = objXSFileUploaderParameters.JavaScript;

					FileUploaderExecuted( this, objMiveVioControlExecutedEventArgs );
				}
			}
			catch( Exception exc )
			{
				// Builds a script that writes the error into the status element of the parent
				// window and shows an alert; the message has line breaks removed and is escaped
				// with EscapeJs before it is placed between quotes.
				string sClientErrorMessage = "";
				string sJavaScript = "";
				sClientErrorMessage += "<script language='javascript'>";
				sJavaScript = sJavaScript + "var oStatus = window.parent.document.getElementById('" + EscapeJs( this.StatusBarId ) + "');";
				sJavaScript += "oStatus.innerHTML = '<font color=\"red\">" + Localization.GetString( "errorAdd", this.LocalResourceFile ) + EscapeJs( exc.Message.Replace( System.Environment.NewLine, "" ) ) + "</font>';";
				sJavaScript += "alert('error - please see the status bar for details');";
				sClientErrorMessage += sJavaScript + "</script>";
				try
				{
					// The script is first handed to subscribers without its script tags; if
					// raising the event throws, the tagged version is registered on this page
					// instead.
					if( FileUploaderExecuted != null )
					{
						XSFileUploaderExecutedEventArgs objMiveVioControlExecutedEventArgs = new XSFileUploaderExecutedEventArgs();
						objMiveVioControlExecutedEventArgs.ShowDocumentProperties = false;
						objMiveVioControlExecutedEventArgs.JavaScript = sJavaScript;
						FileUploaderExecuted( this, objMiveVioControlExecutedEventArgs );
					}
				}
				catch
				{
					// The fixed key lets ClientScript register this script only once per page.
					this.Page.ClientScript.RegisterStartupScript( this.GetType(), "XSFileUploaderPage", sClientErrorMessage );
				}
				// The exception is logged after the client has been told, on both the event path
				// and the fallback path.
				Exceptions.LogException( exc );
			}
		}

		private void cmdCancel_Click(object sender, System.EventArgs e)
		{
			// Cancel raises the event with default arguments and touches no file or record,
			// leaving the host to close the form.
			if( FileUploaderExecuted != null )
			{
				XSFileUploaderExecutedEventArgs objMiveVioControlExecutedEventArgs = new XSFileUploaderExecutedEventArgs();

				FileUploaderExecuted( this, objMiveVioControlExecutedEventArgs );
			}
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Saves the physical file and
		/// writes info on database.
		/// Used for BigUpload.
		/// </summary>
		/// <param name="sFolderPath"></param>
		/// <returns></returns>
		private XSFileUploaderParameters SaveFile( string sFolderPath, bool bFolderModerate )
		{
			// Creates the result the caller reads; it is replaced by UnzipFile's result when an
			// archive is extracted.
			XSFileUploaderParameters objXSFileUploaderParameters = new XSFileUploaderParameters();

			// The target folder, the shared moderation folder included, is created on first use.
			if( !System.IO.Directory.Exists( sFolderPath ) )
			{
				System.IO.Directory.CreateDirectory( sFolderPath );
			}
			int iLastBackSlash = this.filFileUpload1.FileName.Replace( @"\", "/" ).LastIndexOf( @"/" );
			string sFileNameClient = this.filFileUpload1.FileName.Substring( iLastBackSlash + 1, this.filFileUpload1.FileName.Length - iLastBackSlash - 1 );
			// The stored file name comes from XSSecurity; the database gets both the client name
			// and this internal name, and the disk path uses the internal one.
			string sFileNameInternal = XSSecurity.GetFileNameInternal( sFileNameClient );
			string sFilePath = sFolderPath + @"\" + sFileNameInternal;

			bool bIsFileAddAllowed = true;

			ModuleController objModuleController = new ModuleController();
			// Allowed extensions come from the module settings of ModuleId; when the setting is
			// absent or empty every extension is accepted.
			Hashtable objHTModuleSettings = objModuleController.GetModuleSettings( this.ModuleId );
			string sAllowedExtensions = (string)objHTModuleSettings[ "xsdl_AllowedExtensions" ];
			if( sAllowedExtensions != null && sAllowedExtensions != String.Empty )
			{
				bIsFileAddAllowed = false;
			}
			if( !bIsFileAddAllowed )
			{
				char[] sCharTrim = { '.' };
				string sFileExtension = System.IO.Path.GetExtension( sFileNameClient ).Trim( sCharTrim );
				int iAllowedExtensionFirst = sAllowedExtensions.IndexOf( sFileExtension );
				string sFileExtensionComma = sFileExtension + ",";
				int iAllowedExtensionComma = sAllowedExtensions.IndexOf( sFileExtensionComma );

				// The list is split on commas and each entry trimmed of spaces and dots, then
				// compared ignoring case. With "pdf, .DOC,txt" the file "a.doc" has extension
				// "doc" and matches ".DOC"; "a.zip" throws errorAddExtension before anything is
				// written to disk. A name without extension gives "" and passes only if the list
				// holds an empty entry, as in "pdf,,txt".
				if( Array.Exists( sAllowedExtensions.Split( ',' ), s => String.Equals( s.Trim().Trim( sCharTrim ), sFileExtension, StringComparison.OrdinalIgnoreCase ) ) )
				{
					bIsFileAddAllowed = true;
				}
				else
				{
					throw ( new Exception( Localization.GetString( "errorAddExtension", this.LocalResourceFile ) ) );
				}
			}

			//File file[s] already there?
			bool bChkDocumentResourceExists = false;
			MiveVioController objMiveVioController = new MiveVioController();

			// bChkDocumentResourceExists remembers that a file was already at the path; the
			// moderated branch later uses it to link the submission to the existing record.
			if( System.IO.File.Exists( sFilePath ) )
			{
				bChkDocumentResourceExists = true;

				// Overwrite first versions the current file, except when unzip is checked, and
				// then deletes it; without overwrite an alert is registered and the file on disk
				// is left alone.
				if( chxDocumentOverwrite.Checked )
				{
					//first save previous version
					if( chxDocumentUnzip.Checked == false )
					{
						// SaveVersion is given the path of the file still on disk, so it runs
						// before the delete below.
						XSSecurity.SaveVersion( this.FolderID, sFileNameClient, sFilePath, this.ModuleId );
					}

					//Deleting previous file
					System.IO.File.Delete( sFilePath );
				}
				else
				{
					//file already added. If file must be updated choose Upload File Again flag 
					Page.ClientScript.RegisterClientScriptBlock( this.GetType(), "alert", "<script language=\"javascript\" type=\"text/javascript\"> alert(\"" + Localization.GetString( "fileExists", this.LocalResourceFile ) + "\")</script>" );
				}
			}

			// True when the path was free or was just cleared by overwrite; otherwise the method
			// returns an empty result without saving or writing to the database.
			if( !System.IO.File.Exists( sFilePath ) )
			{
				//Saving file physically
				this.filFileUpload1.MoveTo( sFilePath, Brettle.Web.NeatUpload.MoveToOptions.Overwrite );

				try
				{
					// A checked unzip box only changes things for .zip names; other files fall
					// through to a normal single-document insert.
					if( this.chxDocumentUnzip.Checked )
					{
						//it's a zip file, unzip in batch mode
						if( System.IO.Path.GetExtension( sFileNameClient ).ToLower() == ".zip" )
						{
							// Archives are extracted only outside moderation. The zip is deleted
							// in both cases, so a zip sent to a moderated folder with unzip
							// checked leaves no file and no record.
							if( bFolderModerate == false )
							{
								objXSFileUploaderParameters = UnzipFile( sFolderPath, sFileNameInternal );
							}
							else
							{
								Page.ClientScript.RegisterClientScriptBlock( this.GetType(), "alert", "<script language=\"javascript\" type=\"text/javascript\"> alert(\"" + Localization.GetString( "folderModerateNoUnzip", this.LocalResourceFile ) + "\")</script>" );
							}

							//Zip file deleted anyway
							System.IO.File.Delete( sFilePath );
						}
						else
						{
							int iNewDocumentId = Int32.MinValue;

							// Unmoderated uploads become a document directly, with the marker
							// description, no categories and the upload's byte count.
							if( bFolderModerate == false )
							{
								//Insert file information
								iNewDocumentId = objMiveVioController.InsertDocument( this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", this.filFileUpload1.ContentLength, "", this.UserID, this.UserName, this.UserFullName );
							}
							else
							{
								// In a moderated folder, a file that already existed is looked up
								// by its client name; a found record is resubmitted under its own
								// id, name, internal name, description and categories, with the
								// new size.
								if( bChkDocumentResourceExists )
								{
									MiveVioInfoDocument objMiveVioInfoDocument = objMiveVioController.SelectDocumentByDocumentName( sFileNameClient, this.FolderID );
									if( objMiveVioInfoDocument != null )
									{
										string CategoryIdSent = "";
										try
										{
											ArrayList oCategories = new ArrayList();
											oCategories = objMiveVioController.SelectCategoryByDocumentId( objMiveVioInfoDocument.DocumentId );
											foreach( MiveVioInfoCategory oCategory in oCategories )
											{
												string CategoryId = oCategory.CategoryId.ToString();
												CategoryIdSent += CategoryId + ",";
											}
											// Category ids are joined with commas and the trailing
											// one trimmed: ids 3, 7 and 12 give "3,7,12," and then
											// "3,7,12". A failure in the lookup is swallowed and
											// the submission goes ahead with the ids gathered so
											// far.
											CategoryIdSent = CategoryIdSent.Trim( ',' );
										}
										catch
										{}
										iNewDocumentId = objMiveVioController.InsertDocumentModerate( objMiveVioInfoDocument.DocumentId, this.FolderID, objMiveVioInfoDocument.DocumentName, objMiveVioInfoDocument.DocumentNameInternal, objMiveVioInfoDocument.DocumentDescription, this.filFileUpload1.ContentLength, CategoryIdSent, this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
									}
									else
									{
										// No record under that name: a fresh submission with
										// Int32.MinValue in place of an existing document id.
										iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", this.filFileUpload1.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
									}
								}
								else
								{
									// No file existed before, so the submission is always a new
									// one.
									iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", this.filFileUpload1.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
								}
							}

							// This id decides in cmdUpload_Click whether document properties are
							// shown.
							objXSFileUploaderParameters.DocumentId = iNewDocumentId;
						}
					}
					else
					{
						// Without unzip the insert follows the same moderated and unmoderated
						// rules as the non-zip branch above.
						int iNewDocumentId = Int32.MinValue;

						if( bFolderModerate == false )
						{
							//Insert file information
							iNewDocumentId = objMiveVioController.InsertDocument( this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", this.filFileUpload1.ContentLength, "", this.UserID, this.UserName, this.UserFullName );
						}
						else
						{
							if( bChkDocumentResourceExists )
							{
								MiveVioInfoDocument objMiveVioInfoDocument = objMiveVioController.SelectDocumentByDocumentName( sFileNameClient, this.FolderID );
								if( objMiveVioInfoDocument != null )
								{
									string CategoryIdSent = "";
									try
									{
										ArrayList oCategories = new ArrayList();
										oCategories = objMiveVioController.SelectCategoryByDocumentId( objMiveVioInfoDocument.DocumentId );
										foreach( MiveVioInfoCategory oCategory in oCategories )
										{
											string CategoryId = oCategory.CategoryId.ToString();
											CategoryIdSent += CategoryId + ",";
										}
										CategoryIdSent = CategoryIdSent.Trim( ',' );
									}
									catch
									{}
									iNewDocumentId = objMiveVioController.InsertDocumentModerate( objMiveVioInfoDocument.DocumentId, this.FolderID, objMiveVioInfoDocument.DocumentName, objMiveVioInfoDocument.DocumentNameInternal, objMiveVioInfoDocument.DocumentDescription, this.filFileUpload1.ContentLength, CategoryIdSent, this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
								}
								else
								{
									iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", this.filFileUpload1.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
								}
							}
							else
							{
								iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", this.filFileUpload1.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
							}
						}

						objXSFileUploaderParameters.DocumentId = iNewDocumentId;
					}
				}
				catch( Exception exc )
				{
					// After removing the saved file the exception goes on to cmdUpload_Click,
					// whose catch reports it in the status bar and logs it.
					System.IO.File.Delete( sFilePath ); //delete file if database update failed
					throw exc;
				}
			}

			return objXSFileUploaderParameters;
		}

		/// <summary>
		/// Saves the physical file and
		/// writes info on database.
		/// </summary>
		/// <param name="sFolderPath"></param>
		/// <param name="oHttpPostedFile"></param>
		/// <returns></returns>
		private XSFileUploaderParameters SaveFile( string sFolderPath, HttpPostedFile oHttpPostedFile, bool bFolderModerate )
		{
			// Standard-input version of the method above: same checks and database rules, but the
			// bytes come from HttpPostedFile.SaveAs and the size from its ContentLength.
			XSFileUploaderParameters objXSFileUploaderParameters = new XSFileUploaderParameters();

			if( !System.IO.Directory.Exists( sFolderPath ) )
			{
				System.IO.Directory.CreateDirectory( sFolderPath );
			}
			// Same client-path stripping as in cmdUpload_Click, so both build the same stored
			// path.
			int iLastBackSlash = oHttpPostedFile.FileName.Replace( @"\", "/" ).LastIndexOf( @"/" );
			string sFileNameClient = oHttpPostedFile.FileName.Substring( iLastBackSlash + 1, oHttpPostedFile.FileName.Length - iLastBackSlash - 1 );
			string sFileNameInternal = XSSecurity.GetFileNameInternal( sFileNameClient );
			string sFilePath = sFolderPath + @"\" + sFileNameInternal;

			bool bIsFileAddAllowed = true;

			ModuleController objModuleController = new ModuleController();
			Hashtable objHTModuleSettings = objModuleController.GetModuleSettings( this.ModuleId );
			// Same extension rule as the big-upload overload; an empty or missing setting allows
			// every extension.
			string sAllowedExtensions = (string)objHTModuleSettings[ "xsdl_AllowedExtensions" ];
			if( sAllowedExtensions != null && sAllowedExtensions != String.Empty )
			{
				bIsFileAddAllowed = false;
			}
			if( !bIsFileAddAllowed )
			{
				char[] sCharTrim = { '.' };
				string sFileExtension = System.IO.Path.GetExtension( sFileNameClient ).Trim( sCharTrim );
				int iAllowedExtensionFirst = sAllowedExtensions.IndexOf( sFileExtension );
				string sFileExtensionComma = sFileExtension + ",";
				int iAllowedExtensionComma = sAllowedExtensions.IndexOf( sFileExtensionComma );

				// Case-insensitive match after trimming spaces and dots from each list entry; a
				// miss throws before the file is saved.
				if( Array.Exists( sAllowedExtensions.Split( ',' ), s => String.Equals( s.Trim().Trim( sCharTrim ), sFileExtension, StringComparison.OrdinalIgnoreCase ) ) )
				{
					bIsFileAddAllowed = true;
				}
				else
				{
					throw ( new Exception( Localization.GetString( "errorAddExtension", this.LocalResourceFile ) ) );
				}
			}

			//File file[s] already there?
			bool bChkDocumentResourceExists = false;
			MiveVioController objMiveVioController = new MiveVioController();

			// An existing file is versioned and deleted only with overwrite checked; the flag set
			// here feeds the moderated resubmission.
			if( System.IO.File.Exists( sFilePath ) )
			{
				bChkDocumentResourceExists = true;

				if( chxDocumentOverwrite.Checked )
				{
					//first save previous version
					if( chxDocumentUnzip.Checked == false )
					{
						// Versioning reads the existing file, so it precedes the delete.
						XSSecurity.SaveVersion( this.FolderID, sFileNameClient, sFilePath, this.ModuleId );
					}

					//Deleting previous file
					System.IO.File.Delete( sFilePath );
				}
				else
				{
					//file already added. If file must be updated choose Upload File Again flag 
					Page.ClientScript.RegisterClientScriptBlock( this.GetType(), "alert", "<script language=\"javascript\" type=\"text/javascript\"> alert(\"" + Localization.GetString( "fileExists", this.LocalResourceFile ) + "\")</script>" );
				}
			}

			// Skipped when an existing file was kept, in which case the empty result goes back to
			// the caller.
			if( !System.IO.File.Exists( sFilePath ) )
			{
				//Saving file physically
				oHttpPostedFile.SaveAs( sFilePath );

				try
				{
					// Same outcomes as the other overload: a zip with unzip checked is extracted
					// outside moderation and the archive is always deleted; anything else becomes
					// one document or one moderation submission.
					if( this.chxDocumentUnzip.Checked )
					{
						//it's a zip file, unzip in batch mode
						if( System.IO.Path.GetExtension( sFileNameClient ).ToLower() == ".zip" )
						{
							if( bFolderModerate == false )
							{
								objXSFileUploaderParameters = UnzipFile( sFolderPath, sFileNameInternal );
							}
							else
							{
								Page.ClientScript.RegisterClientScriptBlock( this.GetType(), "alert", "<script language=\"javascript\" type=\"text/javascript\"> alert(\"" + Localization.GetString( "folderModerateNoUnzip", this.LocalResourceFile ) + "\")</script>" );
							}

							//Zip file deleted anyway
							System.IO.File.Delete( sFilePath );
						}
						else
						{
							int iNewDocumentId = Int32.MinValue;

							if( bFolderModerate == false )
							{
								//Insert file information
								iNewDocumentId = objMiveVioController.InsertDocument( this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", oHttpPostedFile.ContentLength, "", this.UserID, this.UserName, this.UserFullName );
							}
							else
							{
								// A previously present file with a matching record is resubmitted
								// under that record's id and categories; otherwise a new
								// submission uses Int32.MinValue.
								if( bChkDocumentResourceExists )
								{
									MiveVioInfoDocument objMiveVioInfoDocument = objMiveVioController.SelectDocumentByDocumentName( sFileNameClient, this.FolderID );
									if( objMiveVioInfoDocument != null )
									{
										string CategoryIdSent = "";
										try
										{
											ArrayList oCategories = new ArrayList();
											oCategories = objMiveVioController.SelectCategoryByDocumentId( objMiveVioInfoDocument.DocumentId );
											foreach( MiveVioInfoCategory oCategory in oCategories )
											{
												string CategoryId = oCategory.CategoryId.ToString();
												CategoryIdSent += CategoryId + ",";
											}
											// Trims the trailing comma left by the join loop.
											CategoryIdSent = CategoryIdSent.Trim( ',' );
										}
										catch
										{}
										iNewDocumentId = objMiveVioController.InsertDocumentModerate( objMiveVioInfoDocument.DocumentId, this.FolderID, objMiveVioInfoDocument.DocumentName, objMiveVioInfoDocument.DocumentNameInternal, objMiveVioInfoDocument.DocumentDescription, oHttpPostedFile.ContentLength, CategoryIdSent, this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
									}
									else
									{
										iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", oHttpPostedFile.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
									}
								}
								else
								{
									iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", oHttpPostedFile.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
								}
							}

							objXSFileUploaderParameters.DocumentId = iNewDocumentId;
						}
					}
					else
					{
						int iNewDocumentId = Int32.MinValue;
						if( bFolderModerate == false )
						{
							//Insert file information
							iNewDocumentId = objMiveVioController.InsertDocument( this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", oHttpPostedFile.ContentLength, "", this.UserID, this.UserName, this.UserFullName );
						}
						else
						{
							// Same lookup as in the unzip branch: resubmission for a known record,
							// new submission otherwise.
							if( bChkDocumentResourceExists )
							{
								MiveVioInfoDocument objMiveVioInfoDocument = objMiveVioController.SelectDocumentByDocumentName( sFileNameClient, this.FolderID );
								if( objMiveVioInfoDocument != null )
								{
									string CategoryIdSent = "";
									try
									{
										ArrayList oCategories = new ArrayList();
										oCategories = objMiveVioController.SelectCategoryByDocumentId( objMiveVioInfoDocument.DocumentId );
										foreach( MiveVioInfoCategory oCategory in oCategories )
										{
											string CategoryId = oCategory.CategoryId.ToString();
											CategoryIdSent += CategoryId + ",";
										}
										CategoryIdSent = CategoryIdSent.Trim( ',' );
									}
									catch
									{}
									iNewDocumentId = objMiveVioController.InsertDocumentModerate( objMiveVioInfoDocument.DocumentId, this.FolderID, objMiveVioInfoDocument.DocumentName, objMiveVioInfoDocument.DocumentNameInternal, objMiveVioInfoDocument.DocumentDescription, oHttpPostedFile.ContentLength, CategoryIdSent, this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
								}
								else
								{
									iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", oHttpPostedFile.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
								}
							}
							else
							{
								iNewDocumentId = objMiveVioController.InsertDocumentModerate( Int32.MinValue, this.FolderID, sFileNameClient, sFileNameInternal, "#NODESCRIPTIONUPDATE#", oHttpPostedFile.ContentLength, "", this.UserID, this.UserName, this.UserFullName, XSSecurity.DocumentModerateStatus.Submitted );
							}
						}

						objXSFileUploaderParameters.DocumentId = iNewDocumentId;
					}
				}
				catch( Exception exc )
				{
					// The rethrown exception ends up in the catch of cmdUpload_Click.
					System.IO.File.Delete( sFilePath ); //delete file if database update failed
					throw exc;
				}
			}

			return objXSFileUploaderParameters;
		}

		/// <summary>
		/// Unzip a zip uploaded file
		/// </summary>
		/// <param name="sFolderPath"></param>
		/// <param name="sFileNameInternal"></param>
		/// <returns></returns>
		private XSFileUploaderParameters UnzipFile( string sFolderPath, string sFileNameInternal )
		{
			// The archive is read twice: the first pass creates any new folders on disk and in the
			// database, the second writes each file and records it. The result carries the new
			// document ids and the tree-update script.
			XSFileUploaderParameters objXSFileUploaderParameters = new XSFileUploaderParameters();

			MiveVioController objMiveVioController = new MiveVioController();

			ZipInputStream objZipInputStream = null;
			ZipEntry objZipEntry = null;
			System.IO.FileStream objFileStream = null;
			// Path of the uploaded archive; the variable is reused in the second pass for each
			// extracted file's path.
			string sFilePathComplete = sFolderPath + @"\" + sFileNameInternal;

			// Maps a lowercase folder path under sFolderPath to its folder id, so the second pass
			// can record each file in its folder.
			Hashtable htFoldersHierarchy = new Hashtable();

			try
			{
				//Get all the existing folders only once
				ArrayList alPortalFolders = objMiveVioController.SelectFolderAll( false, this.PortalID );
	
				objZipInputStream = new ZipInputStream( System.IO.File.OpenRead( sFilePathComplete ) );
	
				objZipEntry = objZipInputStream.GetNextEntry();
				
				//flat zipped files and folders list
				ArrayList alFolders = new ArrayList();
				while( objZipEntry != null )
				{
					// Entries count here if they are directories or files with a directory part;
					// root-level files add no folder.
					if( objZipEntry.IsDirectory || System.IO.Path.GetDirectoryName( objZipEntry.Name ) != String.Empty )
					{
						string sFolderPathContained = String.Empty;
						if( objZipEntry.IsDirectory )
						{
							char[] sTrimChar = {'\\'};
							// A directory entry such as "Docs/Sub/" becomes "Docs\Sub" and is
							// added as sFolderPath + "\docs\sub"; paths are lowercased for all
							// later comparisons.
							sFolderPathContained = objZipEntry.Name.Replace( "/", @"\" ).TrimEnd( sTrimChar );
							if( !alFolders.Contains( sFolderPath + @"\" + sFolderPathContained.ToLower() ) )
							{
								alFolders.Add( sFolderPath + @"\" + sFolderPathContained.ToLower() );
							}
						}
						else
						{
							char[] sTrimChar = {'\\'};
							// For a file such as "Docs/Sub/r.pdf" the directory part "Docs\Sub" is
							// taken and added the same way.
							sFolderPathContained = System.IO.Path.GetDirectoryName( objZipEntry.Name.Replace( "/", @"\" ).TrimEnd( sTrimChar ) ).Replace( "/", @"\" );
							if( !alFolders.Contains( sFolderPath + @"\" + sFolderPathContained.ToLower() ) && !alFolders.Contains( sFolderPath + @"\" + sFolderPathContained.ToLower() ) )
							{
								alFolders.Add( sFolderPath + @"\" + sFolderPathContained.ToLower() );
							}
						}
						string sFolderPathContainedTop = sFolderPathContained;
						// Adds every ancestor too: the Substring keeps the text before the last
						// backslash, so "Docs\Sub\Old" yields "Docs\Sub" and then "Docs", and the
						// loop stops once no backslash is left after the first character.
						while( sFolderPathContainedTop.IndexOf( "\\" ) > 0 )
						{
							sFolderPathContainedTop = sFolderPathContainedTop.Substring( 0, sFolderPathContainedTop.Length - ( sFolderPathContainedTop.Length - sFolderPathContainedTop.LastIndexOf( "\\" ) ) );
							if( !alFolders.Contains( sFolderPath + @"\" + sFolderPathContainedTop.ToLower() ) )
							{
								alFolders.Add( sFolderPath + @"\" + sFolderPathContainedTop.ToLower() );
							}
						}
					}
					objZipEntry = objZipInputStream.GetNextEntry();
				}

				// Sorting puts a parent before its children because a path that is a prefix of
				// another sorts first; the loop below needs this, since a folder is created only
				// when its parent is already known.
				alFolders.Sort();

				foreach( string sFolderPathZip in alFolders )
				{
					// Paths that resolve outside sFolderPath, for example through ".." segments,
					// are skipped.
					if( !IsPathInFolder( sFolderPath, sFolderPathZip ) )
					{
						continue;
					}

					bool bFoundInPortalRoot = false;
					bool bFoundInDb = false;

					int iFolderIdModifying = Int32.MinValue;
					int iFolderIdModifyingParent = Int32.MinValue;
					//folder already exists in db?
					foreach (MiveVioInfoFolder oMiveVioInfoFolder in alPortalFolders)
					{
						// An existing folder with the same path, compared with slashes normalized
						// and lowercased, is reused and its id stored for the second pass.
						if( sFolderPathZip.Replace( "/", @"\" ).ToLower() == oMiveVioInfoFolder.FolderPath.Replace( "/", @"\" ).ToLower() )
						{
							bFoundInDb = true;
							iFolderIdModifying = oMiveVioInfoFolder.FolderId;
							htFoldersHierarchy.Add( sFolderPathZip, iFolderIdModifying );
							break;
						}
					}

					if( !bFoundInDb )
					{
						foreach (MiveVioInfoFolder oMiveVioInfoFolder in alPortalFolders )
						{
							// Otherwise the parent path, the text before the last backslash, must
							// match a known folder; if it does not, nothing is created for this
							// path and it gets no entry in htFoldersHierarchy.
							if( sFolderPathZip.Substring( 0, sFolderPathZip.LastIndexOf( @"\" ) ).Replace( "/", @"\" ).ToLower() == oMiveVioInfoFolder.FolderPath.Replace( "/", @"\" ).ToLower() )
							{
								bFoundInPortalRoot = true;
								iFolderIdModifyingParent = oMiveVioInfoFolder.FolderId;
								break;
							}
						}
					
						if( bFoundInPortalRoot && iFolderIdModifyingParent != Int32.MinValue )
						{
							//if doesn't exists in the file system create it
							System.IO.DirectoryInfo objDirectoryInfo = System.IO.Directory.CreateDirectory( sFolderPathZip );

							//Create folder in portal root
							iFolderIdModifying = objMiveVioController.InsertFolder( iFolderIdModifyingParent, objDirectoryInfo.Name, objDirectoryInfo.FullName, true, false, "", this.PortalID );
							
							//Folder added in cache
							MiveVioInfoFolder oMiveVioInfoFolder = new MiveVioInfoFolder();
							// The new folder is appended to the list with its lowercase path, so
							// deeper folders later in the sorted list find it as their parent.
							oMiveVioInfoFolder.FolderId = iFolderIdModifying;
							oMiveVioInfoFolder.FolderName = objDirectoryInfo.Name;
							oMiveVioInfoFolder.FolderPath = sFolderPathZip.ToLower();
							alPortalFolders.Add( oMiveVioInfoFolder );

							htFoldersHierarchy.Add( sFolderPathZip, iFolderIdModifying );

							// Each created folder adds a call that lets the parent window insert
							// the node under its parent id; the folder name is escaped for the
							// quoted argument.
							objXSFileUploaderParameters.JavaScript += "window.parent.updateTreeNodeAfterInsertCallback('FOL|" + iFolderIdModifying + "','FOL|" + iFolderIdModifyingParent + "','" + EscapeJs( objDirectoryInfo.Name ) + "');";
						}
					}
				}
			}
			finally
			{
				// Runs even if the first pass throws: the archive is closed and FolderRebuild is
				// still called for the portal after any folders created so far.
				if( objZipInputStream != null )
				{
					objZipInputStream.Close();
				}

				//rebuild cache
				objMiveVioController.FolderRebuild( this.PortalID );
			}

			// ZipInputStream reads forward only, so the archive is opened again for the second
			// pass.
			try
			{
				//Unzip form zip file
				objZipInputStream = new ZipInputStream( System.IO.File.OpenRead( sFilePathComplete ) );

				objZipEntry = objZipInputStream.GetNextEntry();
				while( objZipEntry != null )
				{
					// Directory entries and names ending in a separator carry no data and are
					// skipped; their folders were handled above.
					if( !objZipEntry.IsDirectory && System.IO.Path.GetFileName( objZipEntry.Name ) != String.Empty )
					{
						int iFolderIdSaving = Int32.MinValue;
						string sFileName = System.IO.Path.GetFileName( objZipEntry.Name );
						string sFileNameSaving = XSSecurity.GetFileNameInternal( sFileName );
						char[] sTrimChar = {'/'};
						// Lowercasing the directory matches the keys of the first pass:
						// "Docs/Sub/r.pdf" gives sFolderPath + "\docs\sub". A root-level entry has
						// directory "", which yields sFolderPath with a trailing separator; no key
						// matches that, so the file is recorded under FolderID.
						string sFileDirectoryNameSaving = System.IO.Path.GetDirectoryName( objZipEntry.Name ).TrimEnd( sTrimChar ).Replace( "/", @"\" );
						string sFileDirectoryPathSaving = sFolderPath + @"\" + sFileDirectoryNameSaving.ToLower();
						sFilePathComplete = sFileDirectoryPathSaving + @"\" + sFileNameSaving;

						// The full target path must still resolve inside sFolderPath, which drops
						// entries whose names climb out through "..".
						if( sFileName != String.Empty && IsPathInFolder( sFolderPath, sFilePathComplete ) ) //we don't want to deal with directories since they've been created
						{
							try
							{
								bool bIsFileAddAllowed = true;

								ModuleController objModuleController = new ModuleController();
								// Module settings are read again for every entry.
								Hashtable objHTModuleSettings = objModuleController.GetModuleSettings( this.ModuleId );
								string sAllowedExtensions = (string)objHTModuleSettings[ "xsdl_AllowedExtensions" ];
								if( sAllowedExtensions != null && sAllowedExtensions != String.Empty )
								{
									bIsFileAddAllowed = false;
								}
								if( bIsFileAddAllowed == false )
								{
									char[] sCharTrim = { '.' };
									string sFileExtension = System.IO.Path.GetExtension( sFileName ).Trim( sCharTrim );
									int iAllowedExtensionFirst = sAllowedExtensions.IndexOf( sFileExtension );
									string sFileExtensionComma = sFileExtension + ",";
									int iAllowedExtensionComma = sAllowedExtensions.IndexOf( sFileExtensionComma );

									// Same extension rule as SaveFile, but a disallowed entry is
									// skipped without an error rather than stopping the upload.
									if( Array.Exists( sAllowedExtensions.Split( ',' ), s => String.Equals( s.Trim().Trim( sCharTrim ), sFileExtension, StringComparison.OrdinalIgnoreCase ) ) )
									{
										bIsFileAddAllowed = true;
									}
								}

								if( bIsFileAddAllowed )
								{
									// With overwrite checked, an existing file is versioned under
									// its folder id, or under FolderID when the folder is unknown,
									// and then deleted; without overwrite it is kept and the entry
									// gets no record or id.
									if( System.IO.File.Exists( sFilePathComplete ) && this.chxDocumentOverwrite.Checked )
									{
										if( htFoldersHierarchy.ContainsKey( sFileDirectoryPathSaving ) )
										{
											iFolderIdSaving = (int)htFoldersHierarchy[ sFileDirectoryPathSaving ];
										}
										else
										{
											iFolderIdSaving = this.FolderID;
										}
										//Save ZIP file version
										XSSecurity.SaveVersion( iFolderIdSaving, sFileName, sFilePathComplete, this.ModuleId );
										//Delete file to be rewritten
										System.IO.File.Delete( sFilePathComplete );
									}

									if( !System.IO.File.Exists( sFilePathComplete ) )
									{
										try
										{
											// File.Create needs the directory to exist; a failure
											// here is caught below and only this entry is lost.
											objFileStream = System.IO.File.Create( sFilePathComplete );

											//Read zipped file
											int iSizeEx = 2048;
											byte[] bDataEx = new byte[ 2048 ];
											// Copies the current entry in 2048-byte chunks; Read
											// returns 0 at the end of the entry, not of the whole
											// archive.
											iSizeEx = objZipInputStream.Read( bDataEx, 0, bDataEx.Length );
											while( iSizeEx > 0 )
											{
												objFileStream.Write( bDataEx, 0, iSizeEx );
												iSizeEx = objZipInputStream.Read( bDataEx, 0, bDataEx.Length );
											}

											int iFileSize = 0;
											try
											{
												// The written length becomes the document size; if
												// reading it fails the size stays 0.
												iFileSize = (int)objFileStream.Length;
											}
											catch{}

											// The stream is closed before the insert so the file
											// is complete on disk when it is recorded.
											objFileStream.Close();

											if( htFoldersHierarchy.ContainsKey( sFileDirectoryPathSaving ) )
											{
												iFolderIdSaving = (int)htFoldersHierarchy[ sFileDirectoryPathSaving ];
											}
											else
											{
												iFolderIdSaving = this.FolderID;
											}

											// Each stored file becomes a document with the marker
											// description and no categories, in the folder mapped
											// from its directory or in FolderID.
											int iDocumentId = objMiveVioController.InsertDocument( iFolderIdSaving, sFileName, sFileNameSaving, @"#NODESCRIPTIONUPDATE#", iFileSize, "", this.UserID, this.UserName, this.UserFullName );

											// These ids make cmdUpload_Click report the extracted
											// documents.
											objXSFileUploaderParameters.DocumentsIds.Add( iDocumentId );
										}
										catch( Exception exc )
										{
											// A failed entry is logged and extraction goes on with
											// the next one; the id list simply lacks it.
											Exceptions.LogException( exc );
											//continuing with others contained files
										}
									}
								}
							}
							catch( Exception exc )
							{
								// Covers settings and versioning failures for this entry in the
								// same way.
								Exceptions.LogException( exc );
								//continuing with others contained files
							}
						}
					}
					objZipEntry = objZipInputStream.GetNextEntry();
				}
			}
			finally
			{
				// Closes the archive and any file stream still referenced, on success or failure.
				if( objZipInputStream != null )
				{
					objZipInputStream.Close();
				}
				if( objFileStream != null )
				{
					objFileStream.Close();
				}
			}

			return objXSFileUploaderParameters;
		}

		/// <summary>
		/// Checks that a path resolves to a location below the given folder
		/// </summary>
		private static bool IsPathInFolder( string sFolderPath, string sPath )
		{
			try
			{
				// Both paths are resolved by GetFullPath, which removes "." and ".." segments, and
				// the base gets one trailing separator so a sibling sharing a prefix does not
				// pass: base "D:\f\docs" admits "D:\f\docs\a.txt" but not "D:\f\docs2\a.txt". The
				// comparison ignores case, and any exception, such as invalid characters, returns
				// false.
				string sBase = System.IO.Path.GetFullPath( sFolderPath ).TrimEnd( '\\', '/' ) + System.IO.Path.DirectorySeparatorChar;
				string sFull = System.IO.Path.GetFullPath( sPath );
				return sFull.StartsWith( sBase, StringComparison.OrdinalIgnoreCase );
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Escapes a value for use inside a quoted client script string
		/// </summary>
		private static string EscapeJs( string s )
		{
			// Null becomes an empty string, so callers can pass unset values.
			if( s == null )
			{
				return "";
			}
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			foreach( char c in s )
			{
				// Backslash and both quote marks get a leading backslash so the value cannot end
				// the quoted string it is placed in.
				if( c == '\\' || c == '\'' || c == '"' )
				{
					sb.Append( '\\' ).Append( c );
				}
				else if( c < 32 || c == '<' || c == '>' || c == '&' || c == '\u2028' || c == '\u2029' )
				{
					sb.Append( "\\u" + ( (int)c ).ToString( "x4" ) );
				}
				else
				{
					sb.Append( c );
				}
			}
			return sb.ToString();
		}

		#endregion

	}
}
