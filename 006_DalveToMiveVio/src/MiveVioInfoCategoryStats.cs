/*
 * Holds one row of category view statistics as plain properties over private fields. Nothing is
 * checked or computed, so an unset object keeps 0, null and DateTime.MinValue.
 */
using System;

namespace DalveTo.MiveVio
{
	// Views of one category: a row of the category statistics (or one view in the details).
	public class MiveVioInfoCategoryStats
	{
		private int _CategoryID;
		private string _CategoryHierarchy;
		private DateTime _CategoryStatsTimestamp;
		private int _CategoryViewCount;
		private int _DNNUserId;
		private string _DNNUserFullName;
		private int _DNNTabModuleId;
		private string _TabName;

		/// <summary>
		/// The empty constructor lets callers create the object and then set each property in turn.
		/// </summary>
		public MiveVioInfoCategoryStats()
		{
		}

		public int CategoryID
		{
			get { return _CategoryID;}
			set { _CategoryID = value;}
		}
		public string CategoryHierarchy
		{
			get { return _CategoryHierarchy;}
			set { _CategoryHierarchy = value;}
		}
		public DateTime CategoryStatsTimestamp
		{
			get { return _CategoryStatsTimestamp; }
			set { _CategoryStatsTimestamp = value;}
		}
		public int CategoryViewCount
		{
			get { return _CategoryViewCount;}
			set { _CategoryViewCount = value;}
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
