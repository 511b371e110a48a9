// Stand-in for DNN's file system services (folders and files of a portal), kept in the host's tables.
using DotNetNuke.Common.Utilities;
using DotNetNuke.Data;

namespace DotNetNuke.Services.FileSystem
{
    public class FolderInfo
    {
        public int FolderID { get; set; }
        public int PortalID { get; set; }
        public string FolderPath { get; set; }
    }

    public class FileInfo
    {
        public int FileId { get; set; }
        public int PortalId { get; set; }
        public string FileName { get; set; }
        public int FolderId { get; set; }
        /// <summary>The folder's portal-relative path ("" or ending in "/").</summary>
        public string Folder { get; set; }
        public int Size { get; set; }
        public string ContentType { get; set; }
    }

    public class FolderController
    {
        /// <summary>The folder of a portal by its relative path ("a/b/"), or null.</summary>
        public FolderInfo GetFolder(int portalId, string folderPath)
        {
            return CBO.FillObject<FolderInfo>(Db.Reader("SELECT * FROM {q}Folders WHERE PortalID = ? AND FolderPath = ?", portalId, Normalize(folderPath)));
        }

        public int AddFolder(int portalId, string folderPath)
        {
            FolderInfo folder = GetFolder(portalId, folderPath);
            return folder != null ? folder.FolderID : Db.Insert("INSERT INTO {q}Folders (PortalID, FolderPath) VALUES (?, ?)", portalId, Normalize(folderPath));
        }

        /// <summary>Removes the record of a folder and of the folders and files below it.</summary>
        public void DeleteFolder(int portalId, string folderPath)
        {
            string path = Normalize(folderPath);
            Db.Execute("DELETE f FROM {q}Files f JOIN {q}Folders d ON d.FolderID = f.FolderID WHERE d.PortalID = ? AND d.FolderPath LIKE CONCAT(?, '%')", portalId, path);
            Db.Execute("DELETE FROM {q}Folders WHERE PortalID = ? AND FolderPath LIKE CONCAT(?, '%')", portalId, path);
        }

        private static string Normalize(string folderPath)
        {
            string path = (folderPath ?? "").Replace('\\', '/').TrimStart('/');
            return path == "" || path.EndsWith("/") ? path : path + "/";
        }
    }

    public class FileController
    {
        private const string Select = "SELECT f.*, d.FolderPath AS Folder FROM {q}Files f JOIN {q}Folders d ON d.FolderID = f.FolderID ";

        public int AddFile(int portalId, string fileName, string folderPath, int size, string contentType)
        {
            int folderId = new FolderController().AddFolder(portalId, folderPath);
            Db.Execute("DELETE FROM {q}Files WHERE FolderID = ? AND FileName = ?", folderId, fileName);
            return Db.Insert("INSERT INTO {q}Files (PortalId, FileName, FolderID, Size, ContentType) VALUES (?, ?, ?, ?, ?)", portalId, fileName, folderId, size, contentType);
        }

        public FileInfo GetFileById(int fileId, int portalId)
        {
            return CBO.FillObject<FileInfo>(Db.Reader(Select + "WHERE f.FileId = ? AND f.PortalId = ?", fileId, portalId));
        }

        public void DeleteFile(int portalId, string fileName, int folderId, bool clearCache)
        {
            Db.Execute("DELETE FROM {q}Files WHERE PortalId = ? AND FileName = ? AND FolderID = ?", portalId, fileName, folderId);
        }
    }
}
