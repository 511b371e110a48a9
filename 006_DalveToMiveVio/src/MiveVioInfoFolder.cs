/*
 * Holds one folder record of the library as plain get/set properties over private fields, with no
 * validation or other logic. The scheduled synchronization reads lists of these: it compares
 * FolderPath with directory paths on disk to find folders already recorded, uses FolderId as the
 * parent when inserting child folders or documents, and deletes the record when FolderPath no
 * longer exists on disk.
 */
using DotNetNuke.Services.Search;
using DalveTo.XSWebDav;

namespace DalveTo.MiveVio
{
    public class MiveVioInfoFolder
    {
        #region Private Instance Fields

        private int _FolderId;
        private int _FolderParentId;
        private string _FolderName;
        private string _FolderPath;
        private bool _FolderInheritSecurity;
        private bool _FolderDirectViewOnly;
        private string _FolderDirectKey;
        private int _FolderLevel;
        private int _FolderOrder;
        private bool _FolderTrackOn;

        #endregion

        #region Constructors

        /// <summary>
        /// Leaves every field at its default until a caller sets it: integers 0, strings null and
        /// flags false.
        /// </summary>
        public MiveVioInfoFolder()
        {

        }

        #endregion

        #region Public Properties

        public int FolderId
        {
            get { return _FolderId; }
            set { _FolderId = value; }
        }
        public int FolderParentId
        {
            get { return _FolderParentId; }
            set { _FolderParentId = value; }
        }
        public string FolderName
        {
            get { return _FolderName; }
            set { _FolderName = value; }
        }
        /// <summary>
        /// Holds a full disk path. Synchronization compares it, ignoring case, with a directory's
        /// trimmed full name, while the stored value itself is not trimmed.
        /// </summary>
        public string FolderPath
        {
            get { return _FolderPath; }
            set { _FolderPath = value; }
        }
        public bool FolderInheritSecurity
        {
            get { return _FolderInheritSecurity; }
            set { _FolderInheritSecurity = value; }
        }
        public bool FolderDirectViewOnly
        {
            get { return _FolderDirectViewOnly; }
            set { _FolderDirectViewOnly = value; }
        }
        public string FolderDirectKey
        {
            get { return _FolderDirectKey; }
            set { _FolderDirectKey = value; }
        }
        public int FolderLevel
        {
            get { return _FolderLevel; }
            set { _FolderLevel = value; }
        }
        public int FolderOrder
        {
            get { return _FolderOrder; }
            set { _FolderOrder = value; }
        }
        public bool FolderTrackOn
        {
            get { return _FolderTrackOn; }
            set { _FolderTrackOn = value; }
        }

        #endregion
    }
}
