/*
 * Holds one category's values as a plain mutable object. Each public property reads and writes its
 * matching private field, with no checks or side effects.
 */
using System.Data.SqlTypes;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// The Category information wrapper class.
	/// </summary>
	public class MiveVioInfoCategory
	{
		private int _CategoryId;
		private int _CategoryParentId;
		private string _CategoryName;
		private bool _CategoryInheritSecurity;
		private bool _CategoryDirectViewOnly;
		private string _CategoryDirectKey;
		private int _CategoryLevel;
		private int _CategoryOrder;

		/// <summary>
		/// The parameterless constructor sets nothing, so the ints start at 0, the bools at false
		/// and the strings at null until a caller assigns them.
		/// </summary>
		public MiveVioInfoCategory()
		{

		}
		/// <summary>
		/// The setters accept any value, including negative numbers, repeated ids or null strings,
		/// and store it as given.
		/// </summary>
		public int CategoryId { get { return _CategoryId; } set { _CategoryId = value; } }
		public int CategoryParentId { get { return _CategoryParentId; } set { _CategoryParentId = value; } }
		public string CategoryName { get { return _CategoryName; } set { _CategoryName = value; } }
		public bool CategoryInheritSecurity { get { return _CategoryInheritSecurity; } set { _CategoryInheritSecurity = value; } }
		public bool CategoryDirectViewOnly { get { return _CategoryDirectViewOnly; } set { _CategoryDirectViewOnly = value; } }
		public string CategoryDirectKey { get { return _CategoryDirectKey; } set { _CategoryDirectKey = value; } }
		public int CategoryLevel { get { return _CategoryLevel; } set { _CategoryLevel = value; } }
		public int CategoryOrder { get { return _CategoryOrder; } set { _CategoryOrder = value; } }
	}
}
