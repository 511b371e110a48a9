/*
 * Passes category reads and writes straight to the data provider singleton and adds no logic of
 * its own. Single-row reads map the returned reader onto MiveVioInfoCategory with CBO.FillObject,
 * which yields null when no row comes back. List reads map every row with CBO.FillCollection into
 * an ArrayList of MiveVioInfoCategory, or of MiveVioInfoCategoryDNNRole for role links. Writes
 * forward their arguments unchanged, so validation, hierarchy handling and permission rules all
 * sit in the provider.
 */
using System.Collections;

using DotNetNuke;
using Microsoft.ApplicationBlocks.Data;

using XSSecurity = DalveTo.MiveVio.Security;

namespace DalveTo.MiveVio
{
	public partial class MiveVioController
	{
		#region Category
		#region Categorys
		public MiveVioInfoCategory SelectCategory(int iCategoryId)
		{
			MiveVioInfoCategory oMiveVioInfoCategory = (MiveVioInfoCategory)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectCategory(iCategoryId), typeof(MiveVioInfoCategory));
			return oMiveVioInfoCategory;
		}
		/// <summary>
		/// The name lookup is scoped to one parent, so the same name under two parents resolves to
		/// two different rows. Returns null when no row matches.
		/// </summary>
		public MiveVioInfoCategory SelectCategoryByCategoryName(int iCategoryParentId, string sCategoryName)
		{
			MiveVioInfoCategory oMiveVioInfoCategory = (MiveVioInfoCategory)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectCategoryByCategoryName(iCategoryParentId, sCategoryName), typeof(MiveVioInfoCategory));
			return oMiveVioInfoCategory;
		}
		public ArrayList SelectCategoryAll(bool bWithLevel, int iPortalId)
		{
			ArrayList colCategorys = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryAll(bWithLevel, iPortalId), typeof(MiveVioInfoCategory));
			return colCategorys;
		}
		public ArrayList SelectCategoryChildrenAll(int iCategoryId, int iPortalId)
		{
			ArrayList colCategorys = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryChildrenAll(iCategoryId, iPortalId), typeof(MiveVioInfoCategory));
			return colCategorys;
		}
		/// <summary>
		/// Unlike SelectCategoryChildrenAll, this method takes bWithLevel, which it forwards as-is
		/// to the provider along with the starting category.
		/// </summary>
		public ArrayList SelectCategoryAndChildrenAll(bool bWithLevel, int iCategoryId, int iPortalId)
		{
			ArrayList colCategorys = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryAndChildrenAll(bWithLevel, iCategoryId, iPortalId), typeof(MiveVioInfoCategory));
			return colCategorys;
		}
		public ArrayList SelectCategoryChildren1Level(int iCategoryId)
		{
			ArrayList colCategorys = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryChildren1Level(iCategoryId), typeof(MiveVioInfoCategory));
			return colCategorys;
		}
		public ArrayList SelectCategoryByDocumentId(int iDocumentId)
		{
			ArrayList colCategorys = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryByDocumentId(iDocumentId), typeof(MiveVioInfoCategory));
			return colCategorys;
		}
		public ArrayList SelectCategoryByDocumentModerateId(int iDocumentModerateId)
		{
			ArrayList colCategorys = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryByDocumentModerateId(iDocumentModerateId), typeof(MiveVioInfoCategory));
			return colCategorys;
		}
		/// <summary>
		/// Returns a list instead of one category, so a direct key that matches several rows, or
		/// none, comes back exactly as the provider gives it.
		/// </summary>
		public ArrayList SelectCategoryByDirectKey(string sCategoryDirectKey, int iPortalId)
		{
			ArrayList colCategorys = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryByDirectKey(sCategoryDirectKey, iPortalId), typeof(MiveVioInfoCategory));
			return colCategorys;
		}
		/// <summary>
		/// Returns the id the provider reports for the new row. The inherit-security and
		/// direct-view flags are stored as given.
		/// </summary>
		public int InsertCategory(int iCategoryParentId, string sCategoryName, bool bCategoryInheritSecurity, bool bCategoryDirectViewOnly, string sCategoryDirectKey, int iPortalId)
		{
			int iCategoryId = DataProvider.Instance().InsertCategory(iCategoryParentId, sCategoryName, bCategoryInheritSecurity, bCategoryDirectViewOnly, sCategoryDirectKey, iPortalId);
			return iCategoryId;
		}
		public void UpdateCategory(int iCategoryId, int iCategoryParentId, string sCategoryName, bool bCategoryInheritSecurity, bool bCategoryDirectViewOnly, string sCategoryDirectKey, int iPortalId)
		{
			DataProvider.Instance().UpdateCategory(iCategoryId, iCategoryParentId, sCategoryName, bCategoryInheritSecurity, bCategoryDirectViewOnly, sCategoryDirectKey, iPortalId);
		}
		public void DeleteCategory(int iCategoryId, int iPortalId)
		{
			DataProvider.Instance().DeleteCategory(iCategoryId, iPortalId);
		}
		public void InsertCategoryStats(int iCategoryId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName)
		{
			DataProvider.Instance().InsertCategoryStats(iCategoryId, iTabModuleId, iDNNUserId, sDNNUserFullName);
		}
		/// <summary>
		/// Runs the provider's rebuild for a whole portal. It takes no category id, so it is not
		/// limited to one branch.
		/// </summary>
		public void CategoryRebuild(int iPortalId)
		{
			DataProvider.Instance().CategoryRebuild(iPortalId);
		}
		public ArrayList SelectCategoryDNNRoleAssocByCategoryId(int iCategoryId)
		{
			ArrayList colCategoryDNNRoleAssoc = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryDNNRoleAssocByCategoryId(iCategoryId), typeof(MiveVioInfoCategoryDNNRole));
			return colCategoryDNNRoleAssoc;
		}
		/// <summary>
		/// sSecurityInfo is passed over as a single string. Its format is defined by the provider
		/// and is not checked here.
		/// </summary>
		public void UpdateCategoryDNNRoleAssoc(int iCategoryId, string sSecurityInfo)
		{
			DataProvider.Instance().UpdateCategoryDNNRoleAssoc(iCategoryId, sSecurityInfo);
		}
		#endregion
		#endregion Category
	}
}
