/*
 * Holds one folder statistics record: the folder's ID and hierarchy, a view count with its
 * timestamp, and the user and tab module tied to it. Each member is a plain get/set pair with no
 * checks.
 */
using System;

namespace DalveTo.MiveVio
{
	// Summary description for MiveVioInfoFolderStats.

	public class MiveVioInfoFolderStats
	{
		private int _FolderId;
		private string _FolderHierarchy;

		/// <summary>
		/// The constructor assigns nothing, so an unset timestamp stays DateTime.MinValue.
		/// </summary>
		private DateTime _FolderStatsTimestamp;
		/// <summary>
		/// Unset counts and IDs stay 0, because the type has no defaults beyond the language's own.
		/// </summary>
		private int _FolderViewCount;

		private int _DNNUserId;
		private string _DNNUserFullName;
		private int _DNNTabModuleId;
		private string _TabName;

		public MiveVioInfoFolderStats()
		{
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


		public DateTime FolderStatsTimestamp
		{
			get { return _FolderStatsTimestamp; }
			set { _FolderStatsTimestamp = value;}
		}

		public int FolderViewCount
		{
			get { return _FolderViewCount;}
			set { _FolderViewCount = value;}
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
