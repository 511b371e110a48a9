namespace DalveTo.MiveVio
{
	using System;
	
    /// <summary>
    /// <para>Represents a row in the MiveVioDocumentTrack table</para>
    /// </summary>
    /// <remarks>
    /// The following attributes are defined at the class level:
	/// <list type="table">
	/// <listheader><term>Attribute Name</term><description>Description</description></listheader>
	/// <item><term>Serializable</term><description>Enable this class to be serialized (i.e. persisted in ViewState)</description></item>
	/// </list>
    /// </remarks>
    [Serializable()]
    public class MiveVioInfoDocumentTrack
    {
		
        /// <summary>
        /// Create a new object.
        /// </summary>
        public MiveVioInfoDocumentTrack()
        {
        }
		
        // PortalId property
        private int _PortalId;		
        /// <summary>
		/// Gets or sets PortalId.
		/// </summary>
		public int PortalId
        {
            get
            {
                return _PortalId;
            }
            set
            {
                _PortalId = value;
            }
        }

        // DocumentId property
        private int _DocumentId;		
        /// <summary>
		/// Gets or sets DocumentId.
		/// </summary>
		public int DocumentId
        {
            get
            {
                return _DocumentId;
            }
            set
            {
                _DocumentId = value;
            }
        }

        // DocumentName property
        private string _DocumentName;		
        /// <summary>
		/// Gets or sets DocumentName.
		/// </summary>
		public string DocumentName
        {
            get
            {
                return _DocumentName;
            }
            set
            {
                _DocumentName = value;
            }
        }

        // DNNUserEmail property
        private string _DNNUserEmail;		
        /// <summary>
		/// Gets or sets DNNUserEmail.
		/// </summary>
		public string DNNUserEmail
        {
            get
            {
                return _DNNUserEmail;
            }
            set
            {
                _DNNUserEmail = value;
            }
        }

        // FolderId property
        private int _FolderId;		
        /// <summary>
		/// Gets or sets FolderId.
		/// </summary>
		public int FolderId
        {
            get
            {
                return _FolderId;
            }
            set
            {
                _FolderId = value;
            }
        }

        // FolderName property
        private string _FolderName;		
        /// <summary>
		/// Gets or sets FolderName.
		/// </summary>
		public string FolderName
        {
            get
            {
                return _FolderName;
            }
            set
            {
                _FolderName = value;
            }
        }
    }
}
