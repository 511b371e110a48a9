/*
 * Sends a stored document to the browser as an attachment, picking the file from query-string
 * values that lazily parsed properties read. Page_Load finds the current user and roles and copies
 * them, with the portal root folder and administrator role name, into static members of
 * XSSecurity. It then loads the document record as a version, a moderated copy or a regular
 * document. Regular documents need a folder or category permission table that grants view;
 * versioned and moderated ones skip that check. With confirmation requested, the button's click
 * calls Download, which repeats the lookup and check before DownloadFile writes the bytes or a
 * WebDav link.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using System.IO;

using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security.Roles;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;

using DalveTo.XSWebDav;
using DalveTo.MiveVio;

namespace DalveTo.MiveVio
{
    /// <summary>
    ///		Summary description for XSFileDownloader.
    /// </summary>
    public class XSFileDownloader : System.Web.UI.UserControl
    {
        /// <summary>
        /// Starts disabled on every load; Page_Load enables it only when a confirmed download is
        /// allowed, and InitializeComponent attaches its Click handler.
        /// </summary>
        protected System.Web.UI.WebControls.Button btnDownload;

        /// <summary>
        /// Backing fields for the query-string properties below. -1, Int32.MinValue, an empty
        /// string or false mean not yet read, so a missing or unparsable value is not cached and is
        /// looked up again on each access.
        /// </summary>
        private int _iTabID = -1;
        private int _iDocumentID = -1;
        private int _iDocumentVersionID = -1;
        private int _iDocumentModerateID = -1;
        private int _iCategoryID = -1;
        private int _iPortalID = -1;
        private string _sLocalResourceFile = "";
        private int _iTabModuleId = Int32.MinValue;
        /// <summary>
        /// UserId, UserFullName and UserRoles have no query-string source. Page_Load sets them from
        /// the user lookup, or to -1, empty and null for anonymous requests.
        /// </summary>
        private int _iUserId = Int32.MinValue;
        private string _sUserFullName = "";
        private string[] _sUserRoles;
        private string _sUserAdministratorRoleName = "";
        private bool _bConfirmDownload = false;
        private bool _bIsVersioned = false;
        private bool _bIsModerated = false;
        private bool _bIsFolderTree = false;
        private bool _bRootFolderModeUNCShare = false;
        private bool _bEnableWebDav = false;
        private string _sPortalRootFolder = "";

        /// <summary>
        /// PortalAliasID and PortalAlias follow the same lazy pattern, reading xspaid and xspa.
        /// </summary>
        private int _iPortalAliasID = -1;
        private string _sPortalAlias = "";

        public int TabID
        {
            get
            {
                // Parses tabid on first access. For example, tabid=abc makes Int32.Parse throw,
                // the catch keeps -1, and the next read tries again.
                if (_iTabID == -1 && Page.Request.QueryString["tabid"] != null)
                {
                    try
                    {
                        _iTabID = Int32.Parse(Page.Request.QueryString["tabid"]);
                    }
                    catch
                    {
                        _iTabID = -1;
                    }
                }
                return _iTabID;
            }
        }

        public int DocumentID
        {
            get
            {
                if (_iDocumentID == -1 && Page.Request.QueryString["xsdid"] != null)
                {
                    try
                    {
                        _iDocumentID = Int32.Parse(Page.Request.QueryString["xsdid"]);
                    }
                    catch
                    {
                        _iDocumentID = -1;
                    }
                }
                return _iDocumentID;
            }
        }

        public int DocumentVersionID
        {
            get
            {
                // Reads the same xsdid key as DocumentID, so the number passed to
                // SelectDocumentVersion when xsiv is present is the xsdid value.
                if (_iDocumentVersionID == -1 && Page.Request.QueryString["xsdid"] != null)
                {
                    try
                    {
                        _iDocumentVersionID = Int32.Parse(Page.Request.QueryString["xsdid"]);
                    }
                    catch
                    {
                        _iDocumentVersionID = -1;
                    }
                }
                return _iDocumentVersionID;
            }
        }

        public int DocumentModerateID
        {
            get
            {
                // Also parsed from xsdid, giving the same value as DocumentID.
                if (_iDocumentModerateID == -1 && Page.Request.QueryString["xsdid"] != null)
                {
                    try
                    {
                        _iDocumentModerateID = Int32.Parse(Page.Request.QueryString["xsdid"]);
                    }
                    catch
                    {
                        _iDocumentModerateID = -1;
                    }
                }
                return _iDocumentModerateID;
            }
        }

        public int CategoryID
        {
            get
            {
                // Supplies the category for the permission lookup when xsift is absent.
                if (_iCategoryID == -1 && Page.Request.QueryString["xscid"] != null)
                {
                    try
                    {
                        _iCategoryID = Int32.Parse(Page.Request.QueryString["xscid"]);
                    }
                    catch
                    {
                        _iCategoryID = -1;
                    }
                }
                return _iCategoryID;
            }
        }

        public int PortalID
        {
            get
            {
                // Portal id from xspid. It scopes the user lookup, the role lookup and
                // PortalRootFolder, so when xspid is missing those run with -1.
                if (_iPortalID == -1 && Page.Request.QueryString["xspid"] != null)
                {
                    try
                    {
                        _iPortalID = Int32.Parse(Page.Request.QueryString["xspid"]);
                    }
                    catch
                    {
                        _iPortalID = -1;
                    }
                }
                return _iPortalID;
            }
        }

        public string LocalResourceFile
        {
            get
            {
                // Resource file for every Localization.GetString call in this control, passed
                // through Server.UrlDecode; it stays empty until xslrf is present.
                if (_sLocalResourceFile == "" && Page.Request.QueryString["xslrf"] != null)
                {
                    try
                    {
                        _sLocalResourceFile = Server.UrlDecode(Page.Request.QueryString["xslrf"]);
                    }
                    catch
                    {
                        _sLocalResourceFile = "";
                    }
                }
                return _sLocalResourceFile;
            }
        }

        public Int32 TabModuleId
        {
            get
            {
                // Uses Int32.MinValue as its unset marker; its value is only passed to
                // InsertDocumentStats.
                if (_iTabModuleId == Int32.MinValue && Page.Request.QueryString["xstmid"] != null)
                {
                    try
                    {
                        _iTabModuleId = Int32.Parse(Page.Request.QueryString["xstmid"]);
                    }
                    catch
                    {
                        _iTabModuleId = Int32.MinValue;
                    }
                }
                return _iTabModuleId;
            }
        }

        public Int32 UserId
        {
            get
            {
                return _iUserId;
            }
            set
            {
                _iUserId = value;
            }
        }

        public string UserFullName
        {
            get
            {
                return _sUserFullName;
            }
            set
            {
                _sUserFullName = value;
            }
        }

        public string[] UserRoles
        {
            get
            {
                return _sUserRoles;
            }
            set
            {
                _sUserRoles = value;
            }
        }

        public string UserAdministratorRoleName
        {
            get
            {
                // URL-decoded from xsuarn; Page_Load hands it to XSSecurity.
                if (_sUserAdministratorRoleName == "" && Page.Request.QueryString["xsuarn"] != null)
                {
                    try
                    {
                        _sUserAdministratorRoleName = Server.UrlDecode(Page.Request.QueryString["xsuarn"]);
                    }
                    catch
                    {
                        _sUserAdministratorRoleName = "";
                    }
                }
                return _sUserAdministratorRoleName;
            }
        }

        public bool ConfirmDownload
        {
            get
            {
                if (!_bConfirmDownload && Page.Request.QueryString["xscd"] != null)
                {
                    try
                    {
                        // Boolean.Parse accepts only true or false text. With xscd=1 it throws,
                        // the catch yields false, and the document downloads at once without the
                        // button.
                        _bConfirmDownload = Boolean.Parse(Page.Request.QueryString["xscd"]);
                    }
                    catch
                    {
                        _bConfirmDownload = false;
                    }
                }
                return _bConfirmDownload;
            }
        }

        public bool IsVersioned
        {
            get
            {
                // Presence-only flag: any value for xsiv, including an empty one as in xsiv=,
                // turns it on, and once true it stays true. IsModerated, IsFolderTree,
                // RootFolderModeUNCShare and EnableWebDav work the same way with their own keys.
                if (!_bIsVersioned && Page.Request.QueryString["xsiv"] != null)
                {
                    _bIsVersioned = true;
                }
                return _bIsVersioned;
            }
        }

        public bool IsModerated
        {
            get
            {
                if (!_bIsModerated && Page.Request.QueryString["xsim"] != null)
                {
                    _bIsModerated = true;
                }
                return _bIsModerated;
            }
        }

        public bool IsFolderTree
        {
            get
            {
                if (!_bIsFolderTree && Page.Request.QueryString["xsift"] != null)
                {
                    _bIsFolderTree = true;
                }
                return _bIsFolderTree;
            }
        }

        public bool RootFolderModeUNCShare
        {
            get
            {
                if (!_bRootFolderModeUNCShare && Page.Request.QueryString["xsrfmus"] != null)
                {
                    _bRootFolderModeUNCShare = true;
                }
                return _bRootFolderModeUNCShare;
            }
        }

        public bool EnableWebDav
        {
            get
            {
                if (!_bEnableWebDav && Page.Request.QueryString["xsewd"] != null)
                {
                    _bEnableWebDav = true;
                }
                return _bEnableWebDav;
            }
        }

        public string PortalRootFolder
        {
            get
            {
                // Not read from the query string but from the portal record for PortalID: its
                // HomeDirectoryMapPath with trailing slashes removed, so C:\Sites\Portals\0\
                // becomes C:\Sites\Portals\0. Any exception leaves it empty, and the lookup is
                // retried on the next access.
                if (_sPortalRootFolder == "")
                {
                    try
                    {
                        _sPortalRootFolder = new DotNetNuke.Entities.Portals.PortalController().GetPortal(this.PortalID).HomeDirectoryMapPath.TrimEnd('\\', '/');
                    }
                    catch
                    {
                        _sPortalRootFolder = "";
                    }
                }
                return _sPortalRootFolder;
            }
        }

        public int PortalAliasID
        {
            get
            {
                if (_iPortalAliasID == -1 && Page.Request.QueryString["xspaid"] != null)
                {
                    try
                    {
                        _iPortalAliasID = Int32.Parse(Page.Request.QueryString["xspaid"]);
                    }
                    catch
                    {
                        _iPortalAliasID = -1;
                    }
                }
                return _iPortalAliasID;
            }
        }

        public string PortalAlias
        {
            get
            {
                if (_sPortalAlias == "" && Page.Request.QueryString["xspa"] != null)
                {
                    try
                    {
                        _sPortalAlias = Page.Request.QueryString["xspa"];
                    }
                    catch
                    {
                        _sPortalAlias = "";
                    }
                }
                return _sPortalAlias;
            }
        }


        private void Page_Load(object sender, System.EventArgs e)
        {
            UserInfo objUserInfo = null;

            // Authenticated requests take their id, full name and roles from the portal user
            // record that matches the login name.
            if (Page.User.Identity.IsAuthenticated)
            {
                objUserInfo = UserController.GetUserByName(this.PortalID, Page.User.Identity.Name, false);
                
                UserId = objUserInfo.UserID;
                UserFullName = objUserInfo.Profile.FullName;

                RoleController objUserRoles = new RoleController ();
                string[] userRoles = objUserRoles.GetRolesByUser(objUserInfo.UserID, this.PortalID);
                UserRoles = userRoles;
            }
            else if (Page.Request.UserAgent != null && Page.Request.QueryString["xsun"] != null && Page.Request.QueryString["xsfn"] != null && XSSecurity.IsMultimedia(Page.Request.QueryString["xsfn"]))
            {
                // Reached by unauthenticated requests that carry a user agent plus xsun and xsfn,
                // and only when XSSecurity.IsMultimedia accepts the xsfn value; the lookup name
                // comes from the request identity.
                string xsun = Page.User.Identity.Name;

                objUserInfo = UserController.GetUserByName(this.PortalID, xsun, false);
                if (objUserInfo != null)
                {
                    // Only this branch sets XSSecurity.UserIsSuperUser.
                    XSSecurity.UserIsSuperUser = objUserInfo.IsSuperUser;

                    UserId = objUserInfo.UserID;
                    UserFullName = objUserInfo.Profile.FullName;

                    RoleController objUserRoles = new RoleController ();
                    string[] userRoles = objUserRoles.GetRolesByUser(objUserInfo.UserID, this.PortalID);
                    UserRoles = userRoles;
                }
                else
                {
                    // No matching user record, so the request is treated as anonymous.
                    UserId = -1;
                    UserFullName = "";
                    UserRoles = null;
                }
            }
            else
            {
                // Anonymous: XSSecurity receives user id -1 and null roles below.
                UserId = -1;
                UserFullName = "";
                UserRoles = null;
            }

            //Security Settings
            XSSecurity.PortalRootFolder = this.PortalRootFolder;
            // These static XSSecurity members are assigned before any permission lookup in this
            // method or in Download, so those lookups run after this request's user, roles and
            // portal folder are in place.
            XSSecurity.UserRoles = UserRoles;
            XSSecurity.UserAdministratorRoleName = UserAdministratorRoleName;
            XSSecurity.UserId = UserId;

            // Disabled by default and given its localized caption. Page_Load also runs on the
            // postback before btnDownload_Click, so the confirm branch below enables the button
            // again before the click reaches Download.
            btnDownload.Enabled = false;
            btnDownload.Text = Localization.GetString("lblDownloadButton", LocalResourceFile);
            // A missing or unparsable xsdid leaves -1, and the document error message is formatted
            // with -1.
            if (DocumentID != -1)
            {
                MiveVioController objController = new MiveVioController();
                MiveVioInfoDocument  oDocumentInfo = null;
                // xsiv takes precedence over xsim; with neither, the regular document is read
                // together with the user id.
                if (IsVersioned)
                {
                    oDocumentInfo = objController.SelectDocumentVersion(DocumentVersionID);
                }
                else if (IsModerated)
                {
                    oDocumentInfo = objController.SelectDocumentModerate(DocumentID);
                }
                else
                {
                    oDocumentInfo = objController.SelectDocument(DocumentID, UserId);
                }

                if (oDocumentInfo != null)
                {
                    // Only regular documents go through the permission check; versioned and
                    // moderated records download directly.
                    if (!IsVersioned && !IsModerated)
                    {
                        Hashtable htSecurity = null;
                        
                        // Folder-tree mode checks the document's own folder; otherwise the check
                        // uses the category from xscid.
                        if(IsFolderTree)
                            htSecurity = XSSecurity.GetUserFolderSecurity(oDocumentInfo.FolderId);
                        else
                            htSecurity = XSSecurity.GetUserCategorySecurity(CategoryID);

                        // A null table reports the security error. A table whose view entry is
                        // false neither downloads nor shows a message, and the button stays
                        // disabled.
                        if (htSecurity != null)
                        {
                            if ((bool)htSecurity["view"])
                            {
                                // With xscd=true the user must click the button; otherwise the
                                // file is sent during this load.
                                if (ConfirmDownload)
                                {
                                    btnDownload.Enabled = true;
                                }
                                else
                                {
                                    Download();
                                }
                            }
                        }
                        else
                        {
                            ProcessDownloadError(Localization.GetString("errorDownloadFileSec", LocalResourceFile));
                        }
                    }
                    else
                    {
                        Download();
                    }
                }
                else
                {
                    // The localized format receives DocumentID as its first argument.
                    ProcessDownloadError(string.Format(Localization.GetString("errorDownloadFileDoc", LocalResourceFile), DocumentID));
                }
            }
            else
            {
                ProcessDownloadError(string.Format(Localization.GetString("errorDownloadFileDoc", LocalResourceFile), DocumentID));
            }
        }

        private void ProcessDownloadError(string sErrorMessage)
        {
            // Shows the message in a Label named lblDownload on the page, styled NormalRed. If the
            // page has no such control, the text is written straight into the response.
            Label lblDownload = (Label)Page.FindControl("lblDownload");
            if (lblDownload != null)
            {
                lblDownload.Text = sErrorMessage;
                lblDownload.CssClass = "NormalRed";
            }
            else
            {
                Response.Write(sErrorMessage);
            }
        }

        private void btnDownload_Click(object sender, System.EventArgs e)
        {
            // Download does the record lookup and permission check again instead of relying on the
            // state from Page_Load.
            Download();
        }

        private void Download()
        {
            // Mirrors the branching of Page_Load, but where Page_Load would enable the button it
            // records statistics and sends the file.
            if (DocumentID != -1)
            {
                MiveVioController objController = new MiveVioController();
                MiveVioInfoDocument  oDocumentInfo = null;
                if (IsVersioned)
                {
                    oDocumentInfo = objController.SelectDocumentVersion(DocumentVersionID);
                }
                else if (IsModerated)
                {
                    oDocumentInfo = objController.SelectDocumentModerate(DocumentID);
                }
                else
                {
                    oDocumentInfo = objController.SelectDocument(DocumentID, UserId);
                }

                if (oDocumentInfo != null)
                {
                    if (!IsVersioned && !IsModerated)
                    {
                        Hashtable htSecurity = null;
                        
                        if(IsFolderTree)
                            htSecurity = XSSecurity.GetUserFolderSecurity(oDocumentInfo.FolderId);
                        else
                            htSecurity = XSSecurity.GetUserCategorySecurity(CategoryID);

                        if (htSecurity != null)
                        {
                            if ((bool)htSecurity["view"])
                            {
                                // Statistics are written only for regular documents that pass the
                                // view check, and before the file is sent; versioned and moderated
                                // downloads are not counted.
                                objController.InsertDocumentStats(DocumentID, TabModuleId, UserId, UserFullName);
                                DownloadFile(oDocumentInfo);
                            }
                        }
                        else
                        {
                            ProcessDownloadError(Localization.GetString("errorDownloadFileSec", LocalResourceFile));
                        }
                    }
                    else
                    {
                        DownloadFile(oDocumentInfo);
                    }
                }
                else
                {
                    ProcessDownloadError(string.Format(Localization.GetString("errorDownloadFileDoc", LocalResourceFile), DocumentID));
                }
            }
            else
            {
                ProcessDownloadError(string.Format(Localization.GetString("errorDownloadFileDoc", LocalResourceFile), DocumentID));
            }
        }

        private void DownloadFile(MiveVioInfoDocument oDocumentInfo)
        {
            FileStream oFileStream = null;
            // Keeps the current script timeout so the finally block can restore it after the
            // timeout is raised for the transfer.
            int iScriptTimeout = HttpContext.Current.Server.ScriptTimeout;
            try
            {
                // Copied to a local because the UNC branch can switch from sending a WebDav link
                // to streaming the file directly.
                bool bEnableWebDav = EnableWebDav;
                string sFolderPath = "";
                string sFileName = "";
                string sFullPath = "";

                // Versioned and moderated files come from their own XSSecurity folders and are
                // found by the internal stored name, not the display name.
                if (IsVersioned)
                {
                    sFolderPath = XSSecurity.VersioningFolderPath;
                    sFileName = oDocumentInfo.DocumentNameInternal;
                    sFullPath = sFolderPath + "\\" + sFileName;
                    oFileStream = File.OpenRead(sFullPath);
                }
                else if (IsModerated)
                {
                    sFolderPath = XSSecurity.ModerateFolderPath;
                    sFileName = oDocumentInfo.DocumentNameInternal;
                    sFullPath = sFolderPath + "\\" + sFileName;
                    oFileStream = File.OpenRead(sFullPath);
                }
                else if (bEnableWebDav)
                {
                    // Without UNC mode, the physical folder is turned into an absolute path and
                    // joined with a forward slash. No stream is opened, so a link file is sent.
                    if (!RootFolderModeUNCShare)
                    {
                        sFolderPath = XSPathHelper.PhysicalToAbsolute(XSSecurity.GetFolderPath(oDocumentInfo.FolderId));
                        sFileName = oDocumentInfo.DocumentNameInternal;
                        sFullPath = sFolderPath + "/" + sFileName;
                    }
                    else
                    {
                        sFolderPath = XSSecurity.GetFolderPath(oDocumentInfo.FolderId);
                        sFileName = oDocumentInfo.DocumentNameInternal;
                        sFullPath = sFolderPath + "\\" + sFileName;
                        // UNC mode: a path with no double backslash anywhere, such as
                        // D:\Docs\a.bin, is opened and streamed as a normal file, while a share
                        // path starting with \\ keeps the link.
                        if (sFullPath.IndexOf(@"\\") != 0
                            && sFullPath.IndexOf(@"\\") < 0)
                        {
                            oFileStream = File.OpenRead(sFullPath);
                            bEnableWebDav = false;
                        }
                    }
                }
                else
                {
                    // Plain mode joins the folder for the document's FolderId and the internal
                    // name with a backslash. File.OpenRead throws for a missing file, and the
                    // catch reports its message.
                    sFolderPath = XSSecurity.GetFolderPath(oDocumentInfo.FolderId);
                    sFileName = oDocumentInfo.DocumentNameInternal;
                    sFullPath = sFolderPath + "\\" + sFileName;
                    oFileStream = File.OpenRead(sFullPath);
                }

                HttpResponse objResponse = HttpContext.Current.Response;
                // Clearing content and headers drops anything rendered so far, so only the file or
                // link goes out.
                objResponse.ClearContent();
                objResponse.ClearHeaders();
                // Raised to the maximum so a large transfer is not cut off; the finally block
                // restores it.
                HttpContext.Current.Server.ScriptTimeout = Int32.MaxValue;
                if (bEnableWebDav)
                {
                    // Win32Link produces the bytes of a link file for the path, and those bytes
                    // are sent instead of the document.
                    DalveTo.XSWebDav.Win32Link oWebDav = new DalveTo.XSWebDav.Win32Link();
                    oWebDav.setWebfile("files on Server", sFullPath, sFolderPath);
                    byte[] bytes = oWebDav.getBytes();

                    // The leading space and the [WebDav] marker become part of the saved name,
                    // which is built from the internal stored name plus .lnk.
                    objResponse.AddHeader("Content-Disposition", "attachment; filename=\" [WebDav]" + GetDocumentName(sFileName) + ".lnk\"");
                    objResponse.AppendHeader("Content-Length", bytes.Length.ToString());
                    objResponse.ContentType = "application/octet-stream";
                    objResponse.BinaryWrite(bytes);
                }
                else
                {
                    // Opens the file here when no branch above did; the UNC file case has already
                    // opened it.
                    if (oFileStream == null)
                        oFileStream = File.OpenRead(sFullPath);
                    // Sends 10 KB chunks. For example, a 25,000-byte file goes out as 10,240,
                    // 10,240 and 4,520 bytes, after which cntRemaining reaches 0.
                    Byte[] buffer = new Byte[10 * 1024];
                    long cntRemaining = oFileStream.Length;
                    // Browsers whose upper-cased name contains IE get the percent-encoded file
                    // name; others receive the display name unchanged.
                    if (Request.Browser.Browser.ToUpper().IndexOf("IE") < 0)
                        objResponse.AddHeader("Content-Disposition", "attachment; filename=\"" + GetDocumentName(oDocumentInfo.DocumentName) + "\"");
                    else
                        objResponse.AddHeader("Content-Disposition", "attachment; filename=\"" + GetDocumentNameEncoded(oDocumentInfo.DocumentName) + "\"");
                    objResponse.AppendHeader("Content-Length", oFileStream.Length.ToString());
                    // The content type comes from the display name's extension, not from the
                    // internal name.
                    objResponse.ContentType = GetContentType(oDocumentInfo.DocumentName);
                    while (cntRemaining > 0) 
                    {
                        // If the client disconnects, cntRemaining is forced negative, which ends
                        // the loop without reading the rest.
                        if (objResponse.IsClientConnected) 
                        {
                            int cntToRead = oFileStream.Read(buffer, 0, 10 * 1024);
                            objResponse.OutputStream.Write(buffer, 0, cntToRead);
                            // Flushing each chunk sends it right away rather than holding the
                            // whole file in the response buffer.
                            Response.Flush();
                            buffer = new Byte[10 * 1024];
                            cntRemaining -= cntToRead;
                        }
                        else 
                        {
                            cntRemaining = Int64.MinValue;
                        }
                    }
                }
                objResponse.Flush();
                objResponse.Close();
                // Response.End raises a ThreadAbortException to stop the page, and the finally
                // block still runs.
                objResponse.End();
            }
            catch (Exception exc)
            {
                ProcessDownloadError(exc.Message);
            }
            finally
            {
                // Runs on success and failure alike: restores the original timeout and releases
                // the file handle.
                HttpContext.Current.Server.ScriptTimeout = iScriptTimeout;
                if (oFileStream != null)
                {
                    oFileStream.Close();
                }
            }
        }

        private string GetDocumentName(string sDocumentName)
        {
            // Returns the name unchanged; it serves the non-IE header and the WebDav link name.
            return sDocumentName;
        }

        private string GetDocumentNameEncoded(string sDocumentName)
        {
            // Encodes only the part before the extension. For example, Résumé v2.pdf becomes
            // R%c3%a9sum%c3%a9%20v2.pdf, with .pdf kept as is.
            string sFile = System.IO.Path.GetExtension(sDocumentName);
            sDocumentName = ToHexString(System.IO.Path.GetFileNameWithoutExtension(sDocumentName)) + sFile;

            return sDocumentName;
        }

        public static string ToHexString(string s)
        {
            // Walks the string one UTF-16 char at a time, copying characters that need no encoding
            // and replacing the others with the percent form of their UTF-8 bytes; an empty string
            // yields an empty string.
            char[] chars = s.ToCharArray();
            StringBuilder builder = new StringBuilder();
            for (int index = 0; index < chars.Length; index++)
            {
                bool needToEncode = NeedToEncode(chars[index]);

                if (needToEncode)
                {
                    string encodedString = ToHexString(chars[index]);
                    builder.Append(encodedString);
                }
                else
                {
                    builder.Append(chars[index]);
                }
            }
            return builder.ToString();
        }

        private static bool NeedToEncode(char chr)
        {
            // Any char above 127 is encoded. ASCII letters, digits and the listed punctuation pass
            // through, and anything else, such as a space or a slash, is encoded.
            string reservedChars = "$-_.+!*'(),@=&";
            if (chr > 127)
                return true;
            if (Char.IsLetterOrDigit(chr) || reservedChars.IndexOf(chr) >= 0)
                return false;
            return true;
        }

        private static string ToHexString(char chr)
        {
            // Each UTF-8 byte becomes % plus lowercase hex from Convert.ToString(byte, 16), so a
            // space gives %20 and é gives %c3%a9.
            UTF8Encoding utf8 = new UTF8Encoding();
            byte[] encodedBytes = utf8.GetBytes(chr.ToString());
            StringBuilder builder = new StringBuilder();
            for (int index = 0; index < encodedBytes.Length; index++)
            {
                builder.AppendFormat("%{0}", Convert.ToString(encodedBytes[index], 16));
            }
            return builder.ToString();
        }

        private string GetContentType(string sDocumentName)
        {
            // Matching uses the lowercased extension, so Report.PDF maps to application/pdf. A
            // name with no extension, or an unlisted one such as .gz from a.tar.gz, falls back to
            // Application/octet-stream.
            string sFile = System.IO.Path.GetExtension(sDocumentName);
            string ctype = "";
            if (sFile.Length > 0)
                sFile = sFile.ToLower();
            if (sFile == ".jpg" || sFile == ".jpeg")
                ctype = "image/jpeg";
            else if (sFile == ".png")
                ctype = "image/png";
            else if (sFile == ".bmp")
                ctype = "image/bmp";
            else if (sFile == ".mpg" || sFile == ".mpeg")
                ctype = "video/mpeg";
            else if (sFile == ".avi")
                ctype = "video/avi";
            else if (sFile == ".pdf")
                ctype = "application/pdf";
            else if (sFile == ".htm" || sFile == ".html")
                ctype = "text/HTML";
            else if (sFile == ".vb" || sFile == ".cs" || sFile == ".ascx" || sFile == ".aspx" || sFile == ".txt")
                ctype = "text/plain";
            else if (sFile == ".doc" || sFile == ".dot" || sFile == ".rtf")
                ctype = "Application/msword";
            else if (sFile == ".csv" || sFile == ".xlt" || sFile == ".xls")
                ctype = "Application/x-msexcel";
            else if (sFile == ".zip" || sFile == ".msi" || sFile == ".exe")
                ctype = "Application";
            else
                ctype = "Application/octet-stream";

            return ctype;
        }

        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            // InitializeComponent runs first, so the Load and Click handlers are attached before
            // base processing and before the Load event fires.
            base.OnInit(e);
        }

        /// <summary>
        /// 		Required method for Designer support - do not modify
        /// 		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnDownload.Click += new System.EventHandler(this.btnDownload_Click);
            this.Load += new System.EventHandler(this.Page_Load);
        }
    }
}
