namespace DalveTo.MiveVio
{
	using System;
	
    /// <summary>
    /// <para>Represents a row in the MiveVioCategoryDNNRoleAssoc table</para>
    /// </summary>
    /// <remarks>
    /// The following attributes are defined at the class level:
	/// <list type="table">
	/// <listheader><term>Attribute Name</term><description>Description</description></listheader>
	/// <item><term>Serializable</term><description>Enable this class to be serialized (i.e. persisted in ViewState)</description></item>
	/// </list>
    /// </remarks>
    [Serializable()]
    public class MiveVioInfoCategoryDNNRole
    {
		
        /// <summary>
        /// Create a new object.
        /// </summary>
        public MiveVioInfoCategoryDNNRole()
        {
        }
		
        // CategoryId property
        private int _CategoryId;		
        /// <summary>
		/// Gets or sets CategoryId.
		/// </summary>
		public int CategoryId
        {
            get
            {
                return _CategoryId;
            }
            set
            {
                _CategoryId = value;
            }
        }

        // DNNRoleName property
        private string _DNNRoleName;		
        /// <summary>
		/// Gets or sets DNNRoleName.
		/// </summary>
		public string DNNRoleName
        {
            get
            {
                return _DNNRoleName;
            }
            set
            {
                _DNNRoleName = value;
            }
        }

        // View property
        private bool _View;		
        /// <summary>
		/// Gets or sets View.
		/// </summary>
		public bool View
        {
            get
            {
                return _View;
            }
            set
            {
                _View = value;
            }
        }

        // Add property
        private bool _Add;		
        /// <summary>
		/// Gets or sets Add.
		/// </summary>
		public bool Add
        {
            get
            {
                return _Add;
            }
            set
            {
                _Add = value;
            }
        }

        // Edit property
        private bool _Edit;		
        /// <summary>
		/// Gets or sets Edit.
		/// </summary>
		public bool Edit
        {
            get
            {
                return _Edit;
            }
            set
            {
                _Edit = value;
            }
        }

        // Delete property
        private bool _Delete;		
        /// <summary>
		/// Gets or sets Delete.
		/// </summary>
		public bool Delete
        {
            get
            {
                return _Delete;
            }
            set
            {
                _Delete = value;
            }
        }

        // Moderate property
        private bool _Moderate;		
        /// <summary>
		/// Gets or sets Moderate.
		/// </summary>
		public bool Moderate
        {
            get
            {
                return _Moderate;
            }
            set
            {
                _Moderate = value;
            }
        }

        // ChangeSecurity property
        private bool _ChangeSecurity;		
        /// <summary>
		/// Gets or sets ChangeSecurity.
		/// </summary>
		public bool ChangeSecurity
        {
            get
            {
                return _ChangeSecurity;
            }
            set
            {
                _ChangeSecurity = value;
            }
        }
    }
}
