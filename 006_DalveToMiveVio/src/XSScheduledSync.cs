/*
 * Runs as a DotNetNuke scheduled task that, for each portal holding an Open-DocumentLibrary
 * module, reconciles the library's folder and document records with the directory tree named in
 * that module's settings. DoWork calls SyncThreadStart, which loads one portal's settings into the
 * underscore fields and then runs SyncThread on a new thread that it joins at once, so portals are
 * handled one after another. Sync copies those fields into working fields, walks the disk adding
 * missing records, then walks the records deleting those whose folder or file is gone. Each step
 * appends HTML lines to a per-portal log file, framed by a header and a legend footer.
 */
using System;
using System.IO;
using System.Collections;
using System.Threading;
using System.Security.Principal;
using DotNetNuke;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Services;
using DotNetNuke.Services.Scheduling;
using DotNetNuke.Security;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Services.Exceptions;
using System.Xml.Serialization;

namespace DalveTo.MiveVio
{
    public class XSScheduledSync : SchedulerClient
    {
        private bool _SecureFiles;

        /// <summary>
        /// The s_, i_ and b_ fields are the working copies that Sync fills from the underscore
        /// fields, which SyncVariablesSetup sets per portal.
        /// </summary>
        private bool b_RootFolderModePortal;
        private bool b_SecureFiles;

        /// <summary>
        /// Held by SyncThread for the whole run, so two runs on this instance cannot interleave
        /// their use of the shared fields.
        /// </summary>
        private Object _Locker = new Object();

        /// <summary>
        /// Identity token captured in SyncVariablesSetup and impersonated on the worker thread; it
        /// is not captured when the current identity is SYSTEM or when reading it fails.
        /// </summary>
        private System.IntPtr _oWindowsIdentityToken = new System.IntPtr();
        private string _PortalRootFolder = string.Empty;
        private int _PortalId = Null.NullInteger;
        private int _ModuleId = Null.NullInteger;
        private bool _RootFolderModePortal = true;
        private string _RootFolderPath = string.Empty;
        private int _UserId = Null.NullInteger;
        private string _UserName = string.Empty;
        private string _UserFullName = string.Empty;
        private string s_PortalRootFolder = string.Empty;
        private int i_PortalId = Null.NullInteger;
        private string s_RootFolderPath = string.Empty;
        private int i_UserId = Null.NullInteger;
        private string s_UserName = string.Empty;
        private string s_UserFullName = string.Empty;

        /// <summary>
        /// Reset to false per portal, so the first SyncLog call of that portal's run deletes the
        /// previous log file.
        /// </summary>
        bool _bSyncLogChecked = false;

        /// <summary>
        /// Keeps the history item so DoWork can record success, failure and log notes on it.
        /// </summary>
        public XSScheduledSync(ScheduleHistoryItem objScheduleHistoryItem)
        {
            this.ScheduleHistoryItem = objScheduleHistoryItem;
        }

        /// <summary>
        /// Calls Progressing to report the task as running, then runs the whole sync. Exceptions
        /// thrown inside Sync are logged by SyncThread and do not reach this catch, so a failure
        /// here comes from portal lookup or settings loading; it marks the run failed, notes the
        /// exception text and passes the exception to Errored and to the exception log.
        /// </summary>
        public override void DoWork()
        {
            try
            {
                Progressing();
                SyncThreadStart();
                ScheduleHistoryItem.Succeeded = true;
                ScheduleHistoryItem.AddLogNote("MiveVio - Success");
            }
            catch (Exception exc)
            {
                ScheduleHistoryItem.Succeeded = false;
                ScheduleHistoryItem.AddLogNote("MiveVio - Error " + exc.ToString());
                Errored(ref exc);
                Exceptions.LogException(exc);
            }
        }

        private void SyncThreadStart()
        {
            // Each qualifying portal gets a thread that is started and joined at once, so portals
            // run strictly in sequence and SyncVariablesSetup does not overwrite fields while a
            // thread still reads them. Portals without the module are skipped.
            PortalController oPortals = new PortalController();
            ArrayList arrPortals = oPortals.GetPortals();
            foreach (PortalInfo oPortal in arrPortals)
            {
                if (this.SyncVariablesSetup(oPortal.PortalID, oPortal.HomeDirectoryMapPath, oPortal.AdministratorId))
                {
                    ThreadStart oThreadStart = new ThreadStart(this.SyncThread);
                    Thread oThread = new Thread(oThreadStart);
                    oThread.Start();
                    oThread.Join();
                }
            }
        }

        /// <summary>
        /// Returns false and changes nothing when the portal has no module of the
        /// Open-DocumentLibrary definition. Otherwise it resets the portal, module, user, root and
        /// security fields to defaults before applying the module settings, so those values never
        /// carry over from the previous portal. Documents inserted later are recorded against the
        /// portal administrator's id under the name "Sync Admin".
        /// </summary>
        private bool SyncVariablesSetup(int iPortalId, string sHomeDirectoryMapPath, int iAdministratorId)
        {
            ModuleController oModuleController = new ModuleController();
            ModuleInfo oModuleInfo = oModuleController.GetModuleByDefinition(iPortalId, "Open-DocumentLibrary");
            if (oModuleInfo != null)
            {
                Hashtable oHashtable = oModuleController.GetModuleSettings(oModuleInfo.ModuleID);
                // Lowercased with trailing backslashes removed, e.g. "D:\Web\Portals\0\" becomes
                // "d:\web\portals\0".
                this._PortalRootFolder = sHomeDirectoryMapPath.ToLower().TrimEnd('\\');
                this._PortalId = iPortalId;
                this._ModuleId = oModuleInfo.ModuleID;
                this._UserId = iAdministratorId;
                this._UserName = "Sync Admin";
                this._UserFullName = "Sync Admin";
                this._RootFolderModePortal = true;
                this._RootFolderPath = string.Empty;
                this._SecureFiles = false;

                // Matched ignoring case: "P" selects portal mode, "UNC" clears it, and any other
                // non-empty value keeps the default of portal mode.
                if ((oHashtable["xsdl_RootFolderMode"] != null) && (((string)oHashtable["xsdl_RootFolderMode"]) != ""))
                {
                    string sSetting = oHashtable["xsdl_RootFolderMode"].ToString();
                    if (sSetting.ToUpper() == "P")
                    {
                        this._RootFolderModePortal = true;
                    }
                    else if (sSetting.ToUpper() == "UNC")
                    {
                        this._RootFolderModePortal = false;
                    }
                }
                // This path becomes the top of the disk walk; without the setting it stays empty.
                if ((oHashtable["xsdl_RootFolderPath"] != null) && (((string)oHashtable["xsdl_RootFolderPath"]) != ""))
                {
                    this._RootFolderPath = oHashtable["xsdl_RootFolderPath"].ToString();
                }
                // Only "TRUE" or "FALSE", in any case, change the flag; any other value leaves it
                // false.
                if ((oHashtable["xsdl_SecureFiles"] != null) && (((string)oHashtable["xsdl_SecureFiles"]) != ""))
                {
                    string sSetting = oHashtable["xsdl_SecureFiles"].ToString();
                    if (sSetting.ToUpper() == "TRUE")
                    {
                        this._SecureFiles = true;
                    }
                    else if (sSetting.ToUpper() == "FALSE")
                    {
                        this._SecureFiles = false;
                    }
                }
                // Captures the current identity's token for the worker thread unless it is SYSTEM;
                // any error is ignored and the field keeps its previous value.
                try
                {
                    if (!WindowsIdentity.GetCurrent().IsSystem)
                    {
                        this._oWindowsIdentityToken = WindowsIdentity.GetCurrent().Token;
                    }
                }
                catch { }
                this._bSyncLogChecked = false;
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Impersonates the captured identity on the worker thread when a token is present and does
        /// not belong to SYSTEM. If impersonation fails the error is logged and Sync still runs
        /// under the thread's own identity. Exceptions from Sync are logged, not rethrown, and the
        /// finally block undoes any impersonation, ignoring errors, before the lock is released.
        /// </summary>
        private void SyncThread()
        {
            lock (this._Locker)
            {
                WindowsImpersonationContext oWindowsImpersonationContext = null;
                WindowsIdentity oWindowsIdentity;
                try
                {
                    if (!(DotNetNuke.Common.Utilities.Null.IsNull(this._oWindowsIdentityToken)))
                    {
                        oWindowsIdentity = new WindowsIdentity(this._oWindowsIdentityToken);
                        if (!(oWindowsIdentity.IsSystem))
                        {
                            oWindowsImpersonationContext = oWindowsIdentity.Impersonate();
                        }
                    }
                }
                catch (Exception exc1)
                {
                    Exceptions.LogException(exc1);
                }
                try
                {
                    this.Sync();
                }
                catch (Exception exc2)
                {
                    Exceptions.LogException(exc2);
                }
                finally
                {
                    try
                    {
                        if (oWindowsImpersonationContext != null)
                        {
                            oWindowsImpersonationContext.Undo();
                        }
                    }
                    catch { }
                }
            }
        }

        /// <summary>
        /// Snapshots the per-portal fields into working fields, then sets the static XSSecurity
        /// flags before the walk makes any XSSecurity name conversion. Adding from disk runs before
        /// deleting from the database, so records just inserted for existing files survive the
        /// second pass.
        /// </summary>
        private void Sync()
        {
            this.s_PortalRootFolder = this._PortalRootFolder;
            this.i_PortalId = this._PortalId;
            this.i_UserId = this._UserId;
            this.s_UserName = this._UserName;
            this.s_UserFullName = this._UserFullName;
            this.b_RootFolderModePortal = this._RootFolderModePortal;
            this.s_RootFolderPath = this._RootFolderPath;
            this.b_SecureFiles = this._SecureFiles;

            XSSecurity.SecureFiles = this.b_SecureFiles;
            XSSecurity.PortalRootFolder = this.s_PortalRootFolder;

            FileSystemInfo oFileParentSystemInfo = null;
            oFileParentSystemInfo = new DirectoryInfo(this.s_RootFolderPath);
            if (oFileParentSystemInfo != null)
            {
                int iFolderParentId = Int32.MinValue;

                MiveVioController c = new MiveVioController();
                // Top-level folders and files of the walk are recorded as children of the portal's
                // root folder record.
                iFolderParentId = c.SelectFolderRoot(this.i_PortalId).FolderId;

                WriteLogHeader("Synchronization Log");
                // If the root directory cannot be listed, this call throws, SyncDatabaseDisk and
                // the footer are skipped, and SyncThread logs the error.
                SyncDiskDatabase(oFileParentSystemInfo, iFolderParentId);
                SyncDatabaseDisk();
                WriteLogFooter();
            }
            else
            {
                WriteLogHeader("Invalid Folder - No Synchronization Log Generated");
            }
        }

        /// <summary>
        /// Seeds the tree-line flags for level 0: "1," when the root has two or more entries, so a
        /// vertical line continues below the first child, else "0,". The finally block calls
        /// FolderRebuild for the portal even when listing the root throws.
        /// </summary>
        private void SyncDiskDatabase(FileSystemInfo oFileParentSystemInfo, int iFolderParentId)
        {
            try
            {
                DirectoryInfo oDirectoryInfo = new DirectoryInfo(oFileParentSystemInfo.FullName);
                string sLinks = "0,";
                if (oDirectoryInfo.GetFileSystemInfos().Length >= 2)
                {
                    sLinks = "1,";
                }
                SyncDiskDatabase(oFileParentSystemInfo, iFolderParentId, 0, sLinks);
            }
            finally
            {
                MiveVioController objLibrary = new MiveVioController();
                objLibrary.FolderRebuild(this.i_PortalId);
            }
        }
        /// <summary>
        /// Recursive walk of one directory at depth iLevel. sLinks holds one comma-terminated flag
        /// per level from 0 to iLevel: "1" draws a vertical line at that level in the log and "0" a
        /// blank, so log lines are indented as a tree. Folders not yet recorded are inserted and
        /// walked; files are matched with documents by internal name and added when missing. An
        /// exception ends the walk of this directory only; it is logged and the caller continues
        /// with its next entry.
        /// </summary>
        private void SyncDiskDatabase(FileSystemInfo oFileParentSystemInfo, int iFolderParentId,
            int iLevel, string sLinks)
        {
            MiveVioController objLibrary = new MiveVioController();
            try
            {
                const string LT = "<div style='font: bold 9px Arial;padding-left: ";
                const string RT = "px'>";

                const string FOLD = "</div>";
                const string FILE = "</span></div>";

                const string xsFolder = "<img src='../images/xsFolder.png'>&nbsp;";
                const string xsFolderAdd = "<img src='../images/xsFolderAdd.png'>&nbsp;";
                const string xsFile = "<img src='../images/xsFile.png'>&nbsp;";
                const string xsFileAdd = "<img src='../images/xsFileAdd.png'>&nbsp;";
                const string xsFileDelete = "<img src='../images/xsFileDelete.png'>&nbsp;";

                int iFileCount = 0;
                bool bBlank = false;

                string sTemp = sLinks;
                string[] oLinks = sTemp.TrimEnd(',').Split(',');
                string sMyLinks = "<div style='font: bold 9px Arial'>";
                string sTheirLinks = sMyLinks;

                // Builds two prefixes that differ only at the current level. For flag "1",
                // sMyLinks ends with an intersection image for middle entries and sTheirLinks with
                // an angle for the last entry; for example, iLevel 1 with sLinks "1,1," gives line
                // then lineints in sMyLinks and line then lineang in sTheirLinks. For flag "0"
                // both end with the angle.
                for (int i = 0; i < oLinks.Length; i++)
                {
                    if ((oLinks[i] == "1") && (i == iLevel))
                    {
                        bBlank = true;
                        sMyLinks = sMyLinks + "<span><img src='../images/lineints.png'></span>";
                        sTheirLinks = sTheirLinks + "<span><img src='../images/lineang.png'></span>";
                    }
                    else if (i == iLevel)
                    {
                        sMyLinks = sMyLinks + "<span><img src='../images/lineang.png'>";
                        sTheirLinks = sMyLinks;
                    }
                    else if (oLinks[i] == "1")
                    {
                        sMyLinks = sMyLinks + "<span><img src='../images/line.png'></span>";
                        sTheirLinks = sMyLinks;
                    }
                    else
                    {
                        sMyLinks = sMyLinks + "<span><img src='../images/blank.png'></span>";
                        sTheirLinks = sMyLinks;
                    }
                }

                if (iLevel == 0)
                {
                    SyncLog(LT + 0 + RT + xsFolder + oFileParentSystemInfo.FullName + FOLD);
                }

                ArrayList objFolder1Level = objLibrary.SelectFolderChildren1Level(iFolderParentId);
                ArrayList objDocument = objLibrary.SelectDocumentByFolderId(iFolderParentId);

                DirectoryInfo oDirectoryInfo = new DirectoryInfo(oFileParentSystemInfo.FullName);
                int iIndex = 0;
                int iLength = oDirectoryInfo.GetFileSystemInfos().Length;
                foreach (FileSystemInfo oChild in oDirectoryInfo.GetFileSystemInfos())
                {
                    iIndex++;
                    // The last entry, counted over files and folders alike, switches to the angle
                    // prefix so the tree line ends there.
                    if ((bBlank) && (iIndex == iLength))
                    {
                        sMyLinks = sTheirLinks;
                    }
                    bool bByPass = false;
                    int iFolderId = -1;
                    bool bDocumentMatch = false;
                    bool bFixNameSpaces = false;
                    if ((oChild.Attributes & FileAttributes.Directory) > 0)
                    {
                        // A recorded folder is found by comparing its path with the trimmed full
                        // path, ignoring case; a match only logs the folder as unchanged and
                        // reuses its id.
                        foreach (MiveVioInfoFolder oFolder in objFolder1Level)
                        {
                            if (oFolder.FolderPath.ToLower() == oChild.FullName.Trim().ToLower())
                            {
                                bByPass = true;
                                iFolderId = oFolder.FolderId;
                                SyncLog(sMyLinks + xsFolder + oChild.Name + FILE);
                                break;
                            }
                        }
                        if (!bByPass)
                        {
                            // Inserts the folder under the current parent with its trimmed name
                            // and untrimmed full path; the returned id becomes the parent for the
                            // recursion.
                            iFolderId = objLibrary.InsertFolder(iFolderParentId,
                                oChild.Name.Trim(), oChild.FullName, true, false, "", this.i_PortalId);
                            SyncLog(sMyLinks + xsFolderAdd + oChild.Name + FILE);
                        }
                        // iFileCount counts only the subfolders handled so far in this directory.
                        iFileCount++;

                        // The parent here is the directory being walked. When it holds no files
                        // and this is its last subfolder, the current level's flag becomes "0", so
                        // deeper lines draw a blank for this level; e.g. with subfolders A and B
                        // and no files, at B iFileCount is 2 and equals the folder count.
                        DirectoryInfo oCheckDirectoryInfo = new DirectoryInfo(oChild.FullName).Parent;
                        int iFolderCountParent = oCheckDirectoryInfo.GetDirectories().Length;
                        int iFileCountParent = oCheckDirectoryInfo.GetFiles().Length;
                        if ((iFileCountParent == 0) && (iFolderCountParent == iFileCount))
                        {
                            oLinks[oLinks.Length - 1] = "0";
                            sLinks = String.Join(",", oLinks);
                            sLinks = sLinks + ",";
                        }

                        // The child's own flag is "1" when it has at least two entries, else "0";
                        // if the child cannot be listed, no flag is added and the recursion runs
                        // without one for its level.
                        string sLinksNew = sLinks;
                        try
                        {
                            DirectoryInfo oDirInfo = new DirectoryInfo(oChild.FullName);
                            if (oDirInfo.GetFileSystemInfos().Length >= 2)
                            {
                                sLinksNew = sLinksNew + "1,";
                            }
                            else
                            {
                                sLinksNew = sLinksNew + "0,";
                            }
                        }
                        catch { }

                        SyncDiskDatabase(oChild, iFolderId, (iLevel + 1), sLinksNew);
                    }
                    else
                    {
                        // A document matches when its internal name equals, ignoring case, either
                        // the internal form of the disk name or the disk name itself. If a file
                        // under the internal form of this path exists and differs from this file's
                        // path, the file is marked for renaming instead of being counted as a
                        // match; otherwise the first match is logged as unchanged.
                        foreach (MiveVioInfoDocument oDocument in objDocument)
                        {
                            if ((oDocument.DocumentNameInternal.ToLower() == XSSecurity.GetFileNameInternal(oChild.Name.Trim()).ToLower()) ||
                                (oDocument.DocumentNameInternal.ToLower() == oChild.Name.Trim().ToLower()))
                            {
                                if (File.Exists(XSSecurity.GetFileNameInternal(oChild.FullName)))
                                {
                                    if (oChild.FullName != XSSecurity.GetFileNameInternal(oChild.FullName))
                                    {
                                        bFixNameSpaces = true;
                                        break;
                                    }
                                    else
                                    {
                                        bDocumentMatch = true;
                                        SyncLog(sMyLinks + xsFile + oChild.Name + FILE);
                                        break;
                                    }
                                }
                                else
                                {
                                    bDocumentMatch = true;
                                    SyncLog(sMyLinks + xsFile + oChild.Name + FILE);
                                    break;
                                }
                            }
                        }

                        try
                        {
                            // Unmatched files are renamed to their internal form, and a failed
                            // move is logged and skipped. A file marked for renaming gets no new
                            // record; any other is inserted under the current folder with its
                            // display and internal names, its size (0 if it cannot be read) and
                            // the sync user. Both cases are logged as added.
                            if (!bDocumentMatch)
                            {
                                string sDocumentName = XSSecurity.GetFileName(oChild.Name);
                                string sDocumentNameInternal = XSSecurity.GetFileNameInternal(sDocumentName);
                                if (bFixNameSpaces)
                                {
                                    string sNewFileName = XSSecurity.GetFileNameInternal(oChild.FullName);
                                    if (sNewFileName != oChild.FullName)
                                    {
                                        try
                                        {
                                            File.Move(oChild.FullName, sNewFileName);
                                        }
                                        catch (Exception exc)
                                        {
                                            Exceptions.LogException(exc);
                                        }
                                    }
                                }
                                else
                                {
                                    string sNewFileName = XSSecurity.GetFileNameInternal(oChild.FullName);
                                    if (sNewFileName != oChild.FullName)
                                    {
                                        try
                                        {
                                            File.Move(oChild.FullName, sNewFileName);
                                        }
                                        catch (Exception exc)
                                        {
                                            Exceptions.LogException(exc);
                                        }
                                    }
                                    long lFileSize = 0;
                                    try
                                    {
                                        lFileSize = ((System.IO.FileInfo)oChild).Length;
                                    }
                                    catch { }
                                    objLibrary.InsertDocument(iFolderParentId, sDocumentName, sDocumentNameInternal,
                                        "#NODESCRIPTIONUPDATE#", lFileSize,
                                        "", this.i_UserId, this.s_UserName, this.s_UserFullName);
                                }
                                SyncLog(sMyLinks + xsFileAdd + oChild.Name + FILE);
                            }
                        }
                        catch (Exception exc)
                        {
                            SyncLog(sMyLinks + xsFileDelete + exc.Message + FILE);
                            Exceptions.LogException(exc);
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                // Writing the error to the sync log may itself fail; that is ignored so the
                // exception log still records the original error.
                try
                {
                    SyncLog("<div style='font: 9px Arial'>" + exc.Message + "</div>");
                }
                catch { }
                Exceptions.LogException(exc);
            }
        }
        /// <summary>
        /// Deletes the record of each folder returned for the portal whose path no longer exists.
        /// For folders that do exist, it deletes each document whose file, the folder path plus a
        /// backslash plus the internal name, is missing. An error here is logged and rethrown, so
        /// Sync skips the footer and SyncThread logs it again.
        /// </summary>
        private void SyncDatabaseDisk()
        {
            try
            {
                const string LT = "<div style='font: bold 9px Arial'>";
                const string RT = "</span></div>";

                const string xsFolderDelete = "<img src='../images/xsFolderDelete.png'>&nbsp;";
                const string xsFileDelete = "<img src='../images/xsFileDelete.png'>&nbsp;";

                MiveVioController objLibrary = new MiveVioController();
                ArrayList oFolders = objLibrary.SelectFolderAll(true, this.i_PortalId);
                foreach (MiveVioInfoFolder oFolder in oFolders)
                {
                    if (!Directory.Exists(oFolder.FolderPath))
                    {
                        objLibrary.DeleteFolder(oFolder.FolderId, this.i_PortalId);
                        SyncLog(LT + xsFolderDelete + oFolder.FolderPath + RT);
                    }
                    else
                    {
                        ArrayList oDocuments = objLibrary.SelectDocumentByFolderId(oFolder.FolderId);
                        foreach (MiveVioInfoDocument oDocument in oDocuments)
                        {
                            if (!File.Exists(oFolder.FolderPath + '\\' + oDocument.DocumentNameInternal))
                            {
                                objLibrary.DeleteDocument(oDocument.DocumentId);
                                SyncLog(LT + xsFileDelete + oFolder.FolderPath + "\\" + oDocument.DocumentName + RT);
                            }
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                try
                {
                    SyncLog("<div style='font: 9px Arial'>" + exc.Message + "</div>");
                }
                catch { }
                Exceptions.LogException(exc);
                throw exc;
            }
        }

        /// <summary>
        /// Appends one line to logs/SyncLog_p&lt;portal id&gt;.htm under the application base
        /// directory, opening and closing the file on each call; e.g. portal 3 writes
        /// SyncLog_p3.htm. On the first call of a portal's run it creates the folder if needed and
        /// deletes the old log, so a run starts a fresh file. Errors are logged and swallowed, so
        /// logging never stops the sync.
        /// </summary>
        private void SyncLog(string sLogText)
        {
            FileStream oFileStream = null;
            StreamWriter oFileStreamWriter = null;
            try
            {
                if (!this._bSyncLogChecked)
                {
                    this._bSyncLogChecked = true;
                    if (!Directory.Exists(AppDomain.CurrentDomain.BaseDirectory +
                        "DesktopModules/MiveVio/logs"))
                    {
                        Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory +
                        "DesktopModules/MiveVio/logs");
                    }
                    if (File.Exists(AppDomain.CurrentDomain.BaseDirectory +
                        "DesktopModules/MiveVio/logs/SyncLog_p" + this.i_PortalId + ".htm"))
                    {
                        File.Delete(AppDomain.CurrentDomain.BaseDirectory +
                        "DesktopModules/MiveVio/logs/SyncLog_p" + this.i_PortalId + ".htm");
                    }
                }
                string sLogFullFile = AppDomain.CurrentDomain.BaseDirectory +
                    "DesktopModules/MiveVio/logs/SyncLog_p" + this.i_PortalId + ".htm";
                oFileStream = new FileStream(sLogFullFile, FileMode.Append, FileAccess.Write);
                oFileStreamWriter = new StreamWriter(oFileStream);
                oFileStreamWriter.WriteLine(sLogText);
            }
            catch (Exception exc)
            {
                Exceptions.LogException(exc);
            }
            finally
            {
                if (oFileStreamWriter != null) { oFileStreamWriter.Close(); }
                if (oFileStream != null) { oFileStream.Close(); }
            }
        }
        /// <summary>
        /// Writes the top of the log page: a checkbox that, when checked, stores an autoRefresh
        /// cookie for one day and reloads the page every 10000 ms, i.e. 10 seconds. Scripts save
        /// the scroll position in cookies on scroll, key press and click and restore it on load, so
        /// a reload keeps the reader's place while the log grows. The title and the server's local
        /// date and time follow.
        /// </summary>
        private void WriteLogHeader(string sHeaderText)
        {
            string sStyleMessage = "";
            sStyleMessage += "<div style='margin:2px;margin-top:5px; font: 9px Arial;" +
                "border:1px solid black;background-color:#ffffcc'>" +
                "<input type='checkbox' id='chxAutoRefresh' " +
                "onclick=\"if(this.checked){createCookie(" +
                "'autoRefresh', 'true', 1);autoRefresh();}" +
                "else{eraseCookie('autoRefresh');" +
                "window.clearInterval(_autoRefreshIntervalId)}\">" +
                "auto refresh page</div>";

            sStyleMessage += "<script type=\"text/javascript\"> /*<![CDATA[*/";
            sStyleMessage += "var _autoRefreshIntervalId;";
            sStyleMessage += "function autoRefresh(){location.reload(true);}";
            sStyleMessage += "if (readCookie('autoRefresh') == 'true') {";
            sStyleMessage += "\tdocument.getElementById('chxAutoRefresh').checked = true;";
            sStyleMessage += "\t_autoRefreshIntervalId = window.setInterval('autoRefresh()',10000);";
            sStyleMessage += "}";

            sStyleMessage += "function getScrollCoordinates() {";
            sStyleMessage += "\tvar scrollX,scrollY;";
            sStyleMessage += "\tif (document.all){if (!document.documentElement.scrollLeft)" +
                "scrollX = document.body.scrollLeft;" +
                "else scrollX = document.documentElement.scrollLeft;" +
                "if (!document.documentElement.scrollTop) scrollY = document.body.scrollTop; " +
                "else scrollY = document.documentElement.scrollTop;}" +
                " else {scrollX = window.pageXOffset; scrollY = window.pageYOffset;}";
            sStyleMessage += "\tcreateCookie('scrollX', scrollX, 1);";
            sStyleMessage += "\tcreateCookie('scrollY', scrollY, 1);";
            sStyleMessage += "}";

            sStyleMessage += "function scrollStart() {";
            sStyleMessage += "var x = readCookie('scrollX');";
            sStyleMessage += "var y = readCookie('scrollY');";
            sStyleMessage += "window.scrollTo(x, y);";
            sStyleMessage += "}";

            sStyleMessage += "function createCookie(name,value,days){";
            sStyleMessage += "\tif (days){";
            sStyleMessage += "\t\tvar date = new Date();";
            sStyleMessage += "\t\tdate.setTime(date.getTime()+(days*24*60*60*1000));";
            sStyleMessage += "\t\tvar expires = ';expires='+date.toGMTString();";
            sStyleMessage += "\t}";
            sStyleMessage += "\telse var expires = \"\";";
            sStyleMessage += "\tdocument.cookie = name+'='+value+expires+';path=/';";
            sStyleMessage += "}";

            sStyleMessage += "function readCookie(name){";
            sStyleMessage += "\tvar nameEQ = name + '=';";
            sStyleMessage += "\tvar ca = document.cookie.split(';');";
            sStyleMessage += "\tfor(var i=0;i < ca.length;i++) {";
            sStyleMessage += "\t\tvar c = ca[i];";
            sStyleMessage += "\t\twhile (c.charAt(0)==' ') c = c.substring(1,c.length);";
            sStyleMessage += "\t\tif (c.indexOf(nameEQ) == 0) return c.substring(nameEQ.length,c.length);";
            sStyleMessage += "\t}";
            sStyleMessage += "\treturn null;";
            sStyleMessage += "}";

            sStyleMessage += "function eraseCookie(name) {";
            sStyleMessage += "\tcreateCookie(name,'',-1);";
            sStyleMessage += "}";

            sStyleMessage += "window.onload = scrollStart;";
            sStyleMessage += "window.onscroll = getScrollCoordinates;";
            sStyleMessage += "window.onkeypress = getScrollCoordinates;";
            sStyleMessage += "window.onclick = getScrollCoordinates;";

            sStyleMessage += "/*]]>*/</script>";
            string sMessage = sStyleMessage;
            sMessage = sMessage + "<p>" +
                "<center style='font: bold 12px Arial;'>" + sHeaderText +
                "</center>" +
                "<center style='font: bold 9px Arial;'>" + DateTime.Now.ToLongDateString() + " " + DateTime.Now.ToLongTimeString() +
                "</center>" +
                "</p>";
            this.SyncLog(sMessage);
        }
        /// <summary>
        /// Appends a legend that pairs each icon used by the two sync passes with its meaning.
        /// </summary>
        private void WriteLogFooter()
        {
            const string RT = "</div>";

            const string LFCS = "<p><fieldset style='font: bold 9px Arial;";
            const string LFCE = "'>";
            const string RF = "</fieldset></p>";
            const string LGCS = "<legend>";
            const string LGCE = "</legend>";

            const string xsFolder = "<img src='../images/xsFolder.png'>&nbsp;";
            const string xsFile = "<img src='../images/xsFile.png'>&nbsp;";
            const string xsFolderAdd = "<img src='../images/xsFolderAdd.png'>&nbsp;";
            const string xsFileAdd = "<img src='../images/xsFileAdd.png'>&nbsp;";
            const string xsFolderDelete = "<img src='../images/xsFolderDelete.png'>&nbsp;";
            const string xsFileDelete = "<img src='../images/xsFileDelete.png'>&nbsp;";

            string sMessage = "";
            sMessage += "<div style='text-align:right;'>" + LFCS + "width:225px;" + LFCE + LGCS + "legend" + LGCE + "<table style='font: bold 9px Arial;' border='0'>" +
                "<tr><td>" + xsFolder + "folder unchanged</td>" +
                "<td>" + xsFile + "file unchanged</td></tr>" +
                "<tr><td>" + xsFolderAdd + "folder added</td>" +
                "<td>" + xsFileAdd + "file added</td></tr>" +
                "<tr><td>" + xsFolderDelete + "folder deleted</td>" +
                "<td>" + xsFileDelete + "file deleted</td></tr>" +
                "</table>" + RF + RT;
            this.SyncLog(sMessage);
        }
    }
}
