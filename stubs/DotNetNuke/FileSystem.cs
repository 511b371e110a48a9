// Stand-in for DNN's file system services (folders and files of a portal).
namespace DotNetNuke.Services.FileSystem
{
    public class FolderInfo
    {
        public int FolderID { get; set; }
        public int PortalID { get; set; }
        public string FolderPath { get; set; }
    }
}
