// Stand-in for DNN's file system services (folders and files of a portal), kept in the host's tables;
// the files' content lies in the folders on disk under the portal's home folder.
using System.Collections;
using System.IO;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Data;

namespace DotNetNuke.Services.FileSystem
{
    /// <summary>
    /// Folder paths are normalized to the form "a/b/" before they are stored or looked up, AddFile
    /// records a missing folder and replaces a same-named file, and the three-argument GetFolder
    /// records a folder that exists on disk the first time it is asked for.
    /// </summary>
    public class FolderInfo
    {
        public int FolderID { get; set; }
        public int PortalID { get; set; }
        /// <summary>The folder's portal-relative path ("" or ending in "/").</summary>
        public string FolderPath { get; set; }
        public string FolderName { get { return FolderPath.TrimEnd('/').Substring(FolderPath.TrimEnd('/').LastIndexOf('/') + 1); } }
        public int StorageLocation { get; set; }
    }

    public class FileInfo
    {
        public int FileId { get; set; }
        public int PortalId { get; set; }
        public string FileName { get; set; }
        public string Extension { get; set; }
        public int FolderId { get; set; }
        /// <summary>The folder's portal-relative path ("" or ending in "/").</summary>
        public string Folder { get; set; }
        public int Size { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public string ContentType { get; set; }
        public int StorageLocation { get; set; }
    }

    public class FolderController
    {
        public enum StorageLocationTypes { InsecureFileSystem = 0, SecureFileSystem = 1, DatabaseSecure = 2 }

        /// <summary>The folder of a portal by its relative path ("a/b/"), or null.</summary>
        public FolderInfo GetFolder(int portalId, string folderPath)
        {
            return CBO.FillObject<FolderInfo>(Db.Reader("SELECT * FROM {q}Folders WHERE PortalID = ? AND FolderPath = ?", portalId, Normalize(folderPath)));
        }

        /// <summary>The folder of a portal by its relative path; a folder that exists on disk is recorded when first asked for.</summary>
        public FolderInfo GetFolder(int portalId, string folderPath, bool ignoreCache)
        {
            FolderInfo folder = GetFolder(portalId, folderPath);
            if (folder == null && Directory.Exists(Path.Combine(new DotNetNuke.Entities.Portals.PortalController().GetPortal(portalId).HomeDirectoryMapPath, Normalize(folderPath))))
            {
                AddFolder(portalId, folderPath);
                folder = GetFolder(portalId, folderPath);
            }
            return folder;
        }

        /// <summary>Records a folder (its directory is the caller's); a folder already recorded keeps its id.</summary>
        public int AddFolder(int portalId, string folderPath)
        {
            FolderInfo folder = GetFolder(portalId, folderPath);
            return folder != null ? folder.FolderID : Db.Insert("INSERT INTO {q}Folders (PortalID, FolderPath) VALUES (?, ?)", portalId, Normalize(folderPath));
        }

        public ArrayList GetFoldersByPortal(int portalId)
        {
            GetFolder(portalId, "", false);
            return CBO.FillCollection(Db.Reader("SELECT * FROM {q}Folders WHERE PortalID = ? ORDER BY FolderPath", portalId), typeof(FolderInfo));
        }

        /// <summary>Removes the record of a folder and of the folders and files below it.</summary>
        public void DeleteFolder(int portalId, string folderPath)
        {
            string path = Normalize(folderPath);
            Db.Execute("DELETE f FROM {q}Files f JOIN {q}Folders d ON d.FolderID = f.FolderID WHERE d.PortalID = ? AND d.FolderPath LIKE CONCAT(?, '%')", portalId, path);
            Db.Execute("DELETE FROM {q}Folders WHERE PortalID = ? AND FolderPath LIKE CONCAT(?, '%')", portalId, path);
        }

        internal static string Normalize(string folderPath)
        {
            string path = (folderPath ?? "").Replace('\\', '/').TrimStart('/');
            return path == "" || path.EndsWith("/") ? path : path + "/";
        }
    }

    public class FileController
    {
        private const string Select = "SELECT f.*, d.FolderPath AS Folder, d.StorageLocation FROM {q}Files f JOIN {q}Folders d ON d.FolderID = f.FolderID ";

        public int AddFile(int portalId, string fileName, string folderPath, int size, string contentType)
        {
            int folderId = new FolderController().AddFolder(portalId, folderPath);
            Db.Execute("DELETE FROM {q}Files WHERE FolderID = ? AND FileName = ?", folderId, fileName);
            return Db.Insert("INSERT INTO {q}Files (PortalId, FileName, Extension, FolderID, Size, ContentType) VALUES (?, ?, ?, ?, ?, ?)",
                portalId, fileName, Path.GetExtension(fileName).TrimStart('.'), folderId, size, contentType);
        }

        public int AddFile(int portalId, string fileName, string extension, long size, int width, int height, string contentType, string folder, int folderId, bool clearCache)
        {
            // In this stub, clearCache and folder are ignored and nothing is cached, whereas DNN
            // clears its cached file list for the folder when clearCache is true.
            Db.Execute("DELETE FROM {q}Files WHERE FolderID = ? AND FileName = ?", folderId, fileName);
            return Db.Insert("INSERT INTO {q}Files (PortalId, FileName, Extension, Size, Width, Height, ContentType, FolderID) VALUES (?, ?, ?, ?, ?, ?, ?, ?)",
                portalId, fileName, extension, size, width, height, contentType, folderId);
        }

        public FileInfo GetFile(string fileName, int portalId, int folderId)
        {
            return CBO.FillObject<FileInfo>(Db.Reader(Select + "WHERE f.FolderID = ? AND f.FileName = ?", folderId, fileName));
        }

        /// <summary>A file by its path relative to the portal's home folder.</summary>
        public FileInfo GetFile(string filePath, int portalId)
        {
            filePath = (filePath ?? "").Replace('\\', '/').TrimStart('/');
            FolderInfo folder = new FolderController().GetFolder(portalId, filePath.Substring(0, filePath.LastIndexOf('/') + 1), false);
            return folder == null ? null : GetFile(filePath.Substring(filePath.LastIndexOf('/') + 1), portalId, folder.FolderID);
        }

        public FileInfo GetFileById(int fileId, int portalId)
        {
            return CBO.FillObject<FileInfo>(Db.Reader(Select + "WHERE f.FileId = ? AND f.PortalId = ?", fileId, portalId));
        }

        public byte[] GetFileContent(int fileId, int portalId)
        {
            FileInfo file = GetFileById(fileId, portalId);
            return file == null ? null : File.ReadAllBytes(new DotNetNuke.Entities.Portals.PortalController().GetPortal(portalId).HomeDirectoryMapPath + file.Folder + file.FileName);
        }

        public void DeleteFile(int portalId, string fileName, int folderId, bool clearCache)
        {
            // As in the AddFile overload, clearCache has no effect here because the stub keeps no
            // cache.
            Db.Execute("DELETE FROM {q}Files WHERE PortalId = ? AND FileName = ? AND FolderID = ?", portalId, fileName, folderId);
        }

        public void DeleteFile(int portalId, string fileName, string folder)
        {
            FolderInfo f = new FolderController().GetFolder(portalId, folder, false);
            if (f != null) DeleteFile(portalId, fileName, f.FolderID, true);
        }
    }
}
