/*
 * Holds one document statistics record: the document and its download count and timestamp, the
 * folder it sits in, and the user and tab module tied to the record. Each member is a plain
 * get/set pair with no checks or derived values.
 */
using System;

namespace DalveTo.MiveVio
{
	// Summary description for MiveVioInfoDocumentStats.

	public class MiveVioInfoDocumentStats
	{
		private int _DocumentId;
		private string _DocumentName;
		/// <summary>
		/// The constructor assigns nothing, so an unset timestamp stays DateTime.MinValue.
		/// </summary>
		private DateTime _DocumentStatsTimestamp;
		private int _DocumentDownloadCount;

		private int _FolderId;
		/// <summary>
		/// Kept as its own string next to FolderId; nothing here derives one from the other.
		/// </summary>
		private string _FolderHierarchy;
		
		private int _DNNUserId;
		/// <summary>
		/// Stored separately from DNNUserId, so the two must be set together to stay consistent.
		/// </summary>
		private string _DNNUserFullName;
		private int _DNNTabModuleId;
		private string _TabName;

		public MiveVioInfoDocumentStats()
		{
		}

		public int DocumentId
		{
			get { return _DocumentId;}
			set { _DocumentId = value;}
		}

		public string DocumentName
		{
			get { return _DocumentName;}
			set { _DocumentName = value;}
		}

		public DateTime DocumentStatsTimestamp
		{
			get { return _DocumentStatsTimestamp; }
			set { _DocumentStatsTimestamp = value;}
		}

		public int DocumentDownloadCount
		{
			get { return _DocumentDownloadCount;}
			set { _DocumentDownloadCount = value;}
		}

		public int FolderId
		{
			get { return _FolderId;}
			set { _FolderId = value;}
		}

		public string FolderHierarchy
		{
			get { return _FolderHierarchy;}
			set { _FolderHierarchy = value;}
		}


		public int DNNUserId
		{
			get { return _DNNUserId;}
			set { _DNNUserId = value;}
		}

		public string DNNUserFullName
		{
			get { return _DNNUserFullName;}
			set { _DNNUserFullName = value;}
		}

		public int DNNTabModuleId
		{
			get { return _DNNTabModuleId;}
			set { _DNNTabModuleId = value;}
		}

		public string TabName 
		{
			get { return _TabName;}
			set { _TabName = value;}
		}
	}
}
