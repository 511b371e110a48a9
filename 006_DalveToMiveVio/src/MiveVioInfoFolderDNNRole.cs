namespace DalveTo.MiveVio
{
	/// <summary>
	/// One role's rights on one folder (a row of the folder role table). The flags match the
	/// user rights of MiveVioInfoFolderDNNUser; every flag defaults to false.
	/// </summary>
	public class MiveVioInfoFolderDNNRole
	{
		private int _FolderId;
		private string _DNNRoleName;
		private bool _View;
		private bool _Add;
		private bool _Edit;
		private bool _Delete;
		private bool _Track;
		private bool _Moderate;
		private bool _ChangeSecurity;
		private bool _AddDoc;
		private bool _EditDoc;
		private bool _TrackDoc;

		public MiveVioInfoFolderDNNRole()
		{
		}

		public int FolderId { get { return _FolderId; } set { _FolderId = value; } }
		public string DNNRoleName { get { return _DNNRoleName; } set { _DNNRoleName = value; } }
		public bool View { get { return _View; } set { _View = value; } }
		public bool Add { get { return _Add; } set { _Add = value; } }
		public bool Edit { get { return _Edit; } set { _Edit = value; } }
		public bool Delete { get { return _Delete; } set { _Delete = value; } }
		public bool Track { get { return _Track; } set { _Track = value; } }
		public bool Moderate { get { return _Moderate; } set { _Moderate = value; } }
		public bool ChangeSecurity { get { return _ChangeSecurity; } set { _ChangeSecurity = value; } }
		public bool AddDoc { get { return _AddDoc; } set { _AddDoc = value; } }
		public bool EditDoc { get { return _EditDoc; } set { _EditDoc = value; } }
		public bool TrackDoc { get { return _TrackDoc; } set { _TrackDoc = value; } }
	}
}
