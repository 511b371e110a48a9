// Stand-in for DNN's file system services (folders and files of a portal).
using System;
using System.Collections;
using System.IO;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Data;

namespace DotNetNuke.Services.FileSystem
{
    public class FolderInfo
    {
        public int FolderID { get; set; }
        public int PortalID { get; set; }
        public string FolderPath { get; set; }
        public string FolderName { get { return FolderPath.TrimEnd('/').Substring(FolderPath.TrimEnd('/').LastIndexOf('/') + 1); } }
        public int StorageLocation { get; set; }
    }

    /// <summary>A file of a portal: its folder path (with a trailing slash) relative to the portal's home folder.</summary>
    public class FileInfo
    {
        public int FileId { get; set; }
        public int PortalId { get; set; }
        public string FileName { get; set; }
        public string Extension { get; set; }
        public int Size { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public string ContentType { get; set; }
        public string Folder { get; set; }
        public int FolderId { get; set; }
        public int StorageLocation { get; set; }
    }

    /// <summary>The portal's folders, kept in the Folders table; a folder that exists on disk is registered when first asked for.</summary>
    public class FolderController
    {
        public enum StorageLocationTypes { InsecureFileSystem = 0, SecureFileSystem = 1, DatabaseSecure = 2 }

        public FolderInfo GetFolder(int portalId, string folderPath, bool ignoreCache)
        {
            folderPath = (folderPath ?? "").Replace('\\', '/').TrimStart('/');
            if (folderPath != "" && !folderPath.EndsWith("/")) folderPath += "/";
            FolderInfo folder = CBO.FillObject<FolderInfo>(Db.Reader("SELECT * FROM {q}Folders WHERE PortalID = ? AND FolderPath = ?", portalId, folderPath));
            if (folder == null && Directory.Exists(Path.Combine(new DotNetNuke.Entities.Portals.PortalController().GetPortal(portalId).HomeDirectoryMapPath, folderPath)))
            {
                AddFolder(portalId, folderPath);
                folder = CBO.FillObject<FolderInfo>(Db.Reader("SELECT * FROM {q}Folders WHERE PortalID = ? AND FolderPath = ?", portalId, folderPath));
            }
            return folder;
        }

        public int AddFolder(int portalId, string folderPath)
        {
            folderPath = (folderPath ?? "").Replace('\\', '/').TrimStart('/');
            Directory.CreateDirectory(Path.Combine(new DotNetNuke.Entities.Portals.PortalController().GetPortal(portalId).HomeDirectoryMapPath, folderPath));
            return Db.Insert("INSERT INTO {q}Folders (PortalID, FolderPath, StorageLocation) VALUES (?, ?, 0)", portalId, folderPath);
        }

        public ArrayList GetFoldersByPortal(int portalId)
        {
            GetFolder(portalId, "", false);
            return CBO.FillCollection(Db.Reader("SELECT * FROM {q}Folders WHERE PortalID = ? ORDER BY FolderPath", portalId), typeof(FolderInfo));
        }
    }

    /// <summary>The portal's files, kept in the Files table; their content lies in the folder on disk.</summary>
    public class FileController
    {
        public int AddFile(int portalId, string fileName, string extension, long size, int width, int height, string contentType, string folder, int folderId, bool clearCache)
        {
            Db.Execute("DELETE FROM {q}Files WHERE FolderID = ? AND FileName = ?", folderId, fileName);
            return Db.Insert("INSERT INTO {q}Files (PortalId, FileName, Extension, Size, Width, Height, ContentType, Folder, FolderID) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)",
                portalId, fileName, extension, size, width, height, contentType, (folder ?? "").Replace('\\', '/'), folderId);
        }

        public FileInfo GetFile(string fileName, int portalId, int folderId)
        {
            return CBO.FillObject<FileInfo>(Db.Reader("SELECT f.*, d.StorageLocation FROM {q}Files f JOIN {q}Folders d ON d.FolderID = f.FolderID WHERE f.FolderID = ? AND f.FileName = ?", folderId, fileName));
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
            return CBO.FillObject<FileInfo>(Db.Reader("SELECT f.*, d.StorageLocation FROM {q}Files f JOIN {q}Folders d ON d.FolderID = f.FolderID WHERE f.FileId = ?", fileId));
        }

        public byte[] GetFileContent(int fileId, int portalId)
        {
            FileInfo file = GetFileById(fileId, portalId);
            return file == null ? null : File.ReadAllBytes(new DotNetNuke.Entities.Portals.PortalController().GetPortal(portalId).HomeDirectoryMapPath + file.Folder + file.FileName);
        }

        public void DeleteFile(int portalId, string fileName, int folderId, bool clearCache)
        {
            Db.Execute("DELETE FROM {q}Files WHERE FolderID = ? AND FileName = ?", folderId, fileName);
        }

        public void DeleteFile(int portalId, string fileName, string folder)
        {
            FolderInfo f = new FolderController().GetFolder(portalId, folder, false);
            if (f != null) DeleteFile(portalId, fileName, f.FolderID, true);
        }
    }
}
