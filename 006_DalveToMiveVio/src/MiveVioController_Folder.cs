/*
 * Forwards folder operations to the data provider singleton: tree reads, name and direct-key
 * lookups, moderation checks, writes, rebuilds, access statistics, tracking, and the role and user
 * permission links. Single folders come back through CBO.FillObject, and lists come back through
 * CBO.FillCollection as ArrayLists of the matching info type. SelectFolderModerateAll adds logic
 * of its own: it asks the provider one role at a time and stops at the first role that grants
 * moderation. SelectFolderAll is how the search indexer reaches every folder of a portal.
 */
using System.Collections;

using DotNetNuke;
using Microsoft.ApplicationBlocks.Data;

using XSSecurity = DalveTo.MiveVio.Security;

namespace DalveTo.MiveVio
{
	public partial class MiveVioController
	{
		#region Folder
		#region Folders
		/// <summary>
		/// Folder reads map the provider's reader onto MiveVioInfoFolder through
		/// CBO.FillObject, which returns null when the reader has no row, so callers must check for
		/// null before using the result.
		/// </summary>
		public MiveVioInfoFolder SelectFolder(int iFolderId, int iDNNUserId)
		{
			MiveVioInfoFolder oMiveVioInfoFolder = (MiveVioInfoFolder)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectFolder(iFolderId, iDNNUserId), typeof(MiveVioInfoFolder));
			return oMiveVioInfoFolder;
		}
		/// <summary>
		/// The name lookup is scoped to a parent folder. Returns null when that parent has no child
		/// with this name.
		/// </summary>
		public MiveVioInfoFolder SelectFolderByFolderName(int iFolderParentId, string sFolderName)
		{
			MiveVioInfoFolder oMiveVioInfoFolder = (MiveVioInfoFolder)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectFolderByFolderName(iFolderParentId, sFolderName), typeof(MiveVioInfoFolder));
			return oMiveVioInfoFolder;
		}
		/// <summary>
		/// Reads the root folder by portal id alone. Returns null when no row comes back.
		/// </summary>
		public MiveVioInfoFolder SelectFolderRoot(int iPortalId)
		{
			MiveVioInfoFolder oMiveVioInfoFolder = (MiveVioInfoFolder)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectFolderRoot(iPortalId), typeof(MiveVioInfoFolder));
			return oMiveVioInfoFolder;
		}
		/// <summary>
		/// bWithLevel is forwarded unchanged. The search indexer passes false.
		/// </summary>
		public ArrayList SelectFolderAll(bool bWithLevel, int iPortalId)
		{
			ArrayList colFolders = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderAll(bWithLevel, iPortalId), typeof(MiveVioInfoFolder));
			return colFolders;
		}
		public ArrayList SelectFolderChildrenAll(int iFolderId, int iPortalId)
		{
			ArrayList colFolders = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderChildrenAll(iFolderId, iPortalId), typeof(MiveVioInfoFolder));
			return colFolders;
		}
		public ArrayList SelectFolderAndChildrenAll(bool bWithLevel, int iFolderId, int iPortalId)
		{
			ArrayList colFolders = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderAndChildrenAll(bWithLevel, iFolderId, iPortalId), typeof(MiveVioInfoFolder));
			return colFolders;
		}
		public ArrayList SelectFolderChildren1Level(int iFolderId)
		{
			ArrayList colFolders = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderChildren1Level(iFolderId), typeof(MiveVioInfoFolder));
			return colFolders;
		}
		public ArrayList SelectFolderParents(int iFolderId, int iPortalId)
		{
			ArrayList colFolders = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderParents(iFolderId, iPortalId), typeof(MiveVioInfoFolder));
			return colFolders;
		}
		public ArrayList SelectFolderByDirectKey(string sFolderDirectKey, int iPortalId)
		{
			ArrayList colFolders = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderByDirectKey(sFolderDirectKey, iPortalId), typeof(MiveVioInfoFolder));
			return colFolders;
		}
		public bool SelectFolderModerate(int iFolderId, int iPortalId)
		{
			bool bHasModerate = DataProvider.Instance().SelectFolderModerate(iFolderId, iPortalId);
			return bHasModerate;
		}
		/// <summary>
		/// Checks roles one at a time, with one provider call per role. Example: for roles
		/// ["Editors", "Staff"], where Editors gives false and Staff gives true, the method returns
		/// true after two calls. A null or empty array makes no call and returns false. Once a role
		/// returns true, the remaining roles are not queried.
		/// </summary>
		public bool SelectFolderModerateAll(string[] sDNNRoleNames, int iDNNUserId, int iPortalId)
		{
			bool bHasModerate = false;
			if (sDNNRoleNames != null)
				foreach (string sDNNRoleName in sDNNRoleNames)
				{
				    // The flag is overwritten on each pass, but a true result returns immediately,
				    // so the value that reaches the final return is always false.
				    bHasModerate = DataProvider.Instance().SelectFolderModerateAll(sDNNRoleName, iDNNUserId, iPortalId);
					if (bHasModerate)
						return true;
				}
			return bHasModerate;
		}
		/// <summary>
		/// Stores the folder path string as given, along with the name and parent. Returns the
		/// provider's id for the new folder.
		/// </summary>
		public int InsertFolder(int iFolderParentId, string sFolderName, string sFolderPath, bool bFolderInheritSecurity, bool bFolderDirectViewOnly, string sFolderDirectKey, int iPortalId)
		{
			int iFolderId = DataProvider.Instance().InsertFolder(iFolderParentId, sFolderName, sFolderPath, bFolderInheritSecurity, bFolderDirectViewOnly, sFolderDirectKey, iPortalId);
			return iFolderId;
		}
		public void UpdateFolder(int iFolderId, int iFolderParentId, string sFolderName, string sFolderPath, bool bFolderInheritSecurity, bool bFolderDirectViewOnly, string sFolderDirectKey, int iPortalId)
		{
			DataProvider.Instance().UpdateFolder(iFolderId, iFolderParentId, sFolderName, sFolderPath, bFolderInheritSecurity, bFolderDirectViewOnly, sFolderDirectKey, iPortalId);
		}
		public void DeleteFolder(int iFolderId, int iPortalId)
		{
			DataProvider.Instance().DeleteFolder(iFolderId, iPortalId);
		}
		/// <summary>
		/// Removes a whole portal's folders in one provider call, with no root or parent check
		/// here.
		/// </summary>
		public void DeleteFolderAll(int iPortalId)
		{
			DataProvider.Instance().DeleteFolderAll(iPortalId);
		}
		public void FolderRebuild(int iPortalId)
		{
			DataProvider.Instance().FolderRebuild(iPortalId);
		}
		public void InsertFolderStats(int iFolderId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName)
		{
			DataProvider.Instance().InsertFolderStats(iFolderId, iTabModuleId, iDNNUserId, sDNNUserFullName);
		}
		public ArrayList SelectFolderDNNRoleAssocByFolderId(int iFolderId)
		{
			ArrayList colFolderDNNRoleAssoc = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderDNNRoleAssocByFolderId(iFolderId), typeof(MiveVioInfoFolderDNNRole));
			return colFolderDNNRoleAssoc;
		}
		public void UpdateFolderDNNRoleAssoc(int iFolderId, string sSecurityInfo)
		{
			DataProvider.Instance().UpdateFolderDNNRoleAssoc(iFolderId, sSecurityInfo);
		}
		public ArrayList SelectFolderDNNUserAssocByFolderId(int iFolderId)
		{
			ArrayList colFolderDNNUserAssoc = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderDNNUserAssocByFolderId(iFolderId), typeof(MiveVioInfoFolderDNNUser));
			return colFolderDNNUserAssoc;
		}
		#endregion
		#region Folder_DNNUser
		/// <summary>
		/// Overload of the read above that also passes the inherit-security flag on to the
		/// provider.
		/// </summary>
		public ArrayList SelectFolderDNNUserAssocByFolderId(int iFolderId, bool bFolderInheritSecurity)
		{
			ArrayList colFolderDNNUserAssoc  = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderDNNUserAssocByFolderId(iFolderId, bFolderInheritSecurity),typeof(MiveVioInfoFolderDNNUser));
			return colFolderDNNUserAssoc;
		}
		public void InsertFolderDNNUserAssoc(int iFolderId, int iDNNUserId, string sDNNUserName)
		{
			DataProvider.Instance().InsertFolderDNNUserAssoc(iFolderId, iDNNUserId, sDNNUserName);
		}
		public void DeleteFolderDNNUserAssoc(int iFolderId, int iDNNUserId)
		{
			DataProvider.Instance().DeleteFolderDNNUserAssoc(iFolderId, iDNNUserId);
		}
		/// <summary>
		/// Like the role version, takes user permissions as a single sSecurityInfo string in a
		/// format the provider defines.
		/// </summary>
		public void UpdateFolderDNNUserAssoc(int iFolderId, string sSecurityInfo)
		{
			DataProvider.Instance().UpdateFolderDNNUserAssoc(iFolderId, sSecurityInfo);
		}
		#endregion
		#region Folder_Track
		/// <summary>
		/// Adds a folder and user pair to tracking. DeleteFolderTrack removes the same pair.
		/// </summary>
		public void InsertFolderTrack(int iFolderId, int iDNNUserID)
		{
			DataProvider.Instance().InsertFolderTrack(iFolderId, iDNNUserID);
		}
		public void DeleteFolderTrack(int iFolderId, int iDNNUserID)
		{
			DataProvider.Instance().DeleteFolderTrack(iFolderId, iDNNUserID);
		}
		#endregion Folder_Track
		#endregion Folder
	}
}
