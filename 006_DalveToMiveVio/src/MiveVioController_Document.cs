/*
 * Gives the module one entry point for documents and the data attached to them: live documents,
 * their versions, moderation copies, per-user tracking, and access statistics for documents,
 * folders and categories. Each method makes one call to the data provider singleton. For reads, it
 * maps the reader onto an info type with CBO.FillObject for a single row or CBO.FillCollection for
 * a list. Paged lists come paired with a count method that takes the same filters, so a pager can
 * size itself from the count and then fetch one page at a time. Moderation status enters as an
 * enum and is passed on as its integer value.
 */
using System;
using System.Collections;

using DotNetNuke;
using Microsoft.ApplicationBlocks.Data;

using XSSecurity = DalveTo.MiveVio.Security;

namespace DalveTo.MiveVio
{
	public partial class MiveVioController
	{
		#region Document
		#region Documents
		/// <summary>
		/// One id serves as either a folder or a category, and bIsFolder says which. bIsFlatView is
		/// forwarded for the provider to apply. Pass the same three values to SelectDocumentPaging
		/// so the total matches the pages.
		/// </summary>
		public int SelectDocumentCount(int iFolderOrCategoryId, bool bIsFolder, bool bIsFlatView)
		{
			int iDocumentCount = DataProvider.Instance().SelectDocumentCount(iFolderOrCategoryId, bIsFolder, bIsFlatView);
			return iDocumentCount;
		}
		/// <summary>
		/// Page number, page size and sort expression go to the provider unchanged. The page count
		/// comes from the count call: 45 documents at a page size of 20 give three pages, the last
		/// holding 5.
		/// </summary>
		public ArrayList SelectDocumentPaging(int iFolderOrCategoryId, string sSortExpression, int iPageNumber, int iPageSize, bool bIsFolder, bool bIsFlatView, int iDNNUserID)
		{
			ArrayList colDocuments = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentPaging(iFolderOrCategoryId, sSortExpression, iPageNumber, iPageSize, bIsFolder, bIsFlatView, iDNNUserID), typeof(MiveVioInfoDocument));
			return colDocuments;
		}
		/// <summary>
		/// Takes the current user's id along with the document id, so the provider can shape the
		/// row for that user. Returns null when no row comes back.
		/// </summary>
		public MiveVioInfoDocument SelectDocument(int iDocumentId, int iDNNUserId)
		{
			MiveVioInfoDocument oMiveVioInfoDocument = (MiveVioInfoDocument)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectDocument(iDocumentId, iDNNUserId), typeof(MiveVioInfoDocument));
			return oMiveVioInfoDocument;
		}
		/// <summary>
		/// The search indexer calls this once for each folder of the portal while it builds its
		/// items.
		/// </summary>
		public ArrayList SelectDocumentByFolderId(int iFolderId)
		{
			ArrayList colDocuments = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentByFolderId(iFolderId), typeof(MiveVioInfoDocument));
			return colDocuments;
		}
		/// <summary>
		/// The name lookup is scoped to one folder. Returns null when that folder has no document
		/// with this name.
		/// </summary>
		public MiveVioInfoDocument SelectDocumentByDocumentName(string sDocumentName, int iFolderId)
		{
			MiveVioInfoDocument oMiveVioInfoDocument = (MiveVioInfoDocument)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectDocumentByDocumentName(sDocumentName, iFolderId), typeof(MiveVioInfoDocument));
			return oMiveVioInfoDocument;
		}
		/// <summary>
		/// The display name and the internal name are stored side by side. The user id, user name
		/// and full name are all passed as given. sCategoryIDs is one string whose format the
		/// provider defines.
		/// </summary>
		public void UpdateDocument(int iDocumentId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName)
		{
			DataProvider.Instance().UpdateDocument(iDocumentId, iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName);
		}
		/// <summary>
		/// Sets both the upload and the modified date-and-user sets explicitly, so the caller
		/// decides which history the live document row ends up with.
		/// </summary>
		public void UpdateDocumentFromVersion(int iDocumentId, string sDocumentName, string sDocumentDescription, long lDocumentSize, DateTime dDocumentDateUploaded, int iDNNUserIDUploaded, string sDNNUserNameUploaded, string sDNNUserFullNameUploaded, DateTime dDocumentDateModified, int iDNNUserIDModified, string sDNNUserNameModified, string sDNNUserFullNameModified)
		{
			DataProvider.Instance().UpdateDocumentFromVersion(iDocumentId, sDocumentName, sDocumentDescription, lDocumentSize, dDocumentDateUploaded, iDNNUserIDUploaded, sDNNUserNameUploaded, sDNNUserFullNameUploaded, dDocumentDateModified, iDNNUserIDModified, sDNNUserNameModified, sDNNUserFullNameModified);
		}
		public void UpdateDocumentNames(int iPortalId, string sDocumentExtension, bool bSecureFiles)
		{
			DataProvider.Instance().UpdateDocumentNames(iPortalId, sDocumentExtension, bSecureFiles);
		}
		/// <summary>
		/// Returns the provider's id for the new document. lDocumentSize is a long, so sizes beyond
		/// int range pass through.
		/// </summary>
		public int InsertDocument(int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName)
		{
			int iDocumentId = DataProvider.Instance().InsertDocument(iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, lDocumentSize, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName);
			return iDocumentId;
		}
		public void DeleteDocument(int iDocumentId)
		{
			DataProvider.Instance().DeleteDocument(iDocumentId);
		}

		/// <summary>
		/// Records one access of a document by a user from a given tab module, storing the user's
		/// full name alongside the user id.
		/// </summary>
		public void InsertDocumentStats(int iDocumentId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName)
		{
			DataProvider.Instance().InsertDocumentStats(iDocumentId, iTabModuleId, iDNNUserId, sDNNUserFullName);
		}
		#endregion Documents
		#region DocumentVersion
		/// <summary>
		/// Versions are read into the same MiveVioInfoDocument type as live documents.
		/// </summary>
		public MiveVioInfoDocument SelectDocumentVersion(int iDocumentVersionId)
		{
			MiveVioInfoDocument oMiveVioInfoDocument = (MiveVioInfoDocument)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectDocumentVersion(iDocumentVersionId), typeof(MiveVioInfoDocument));
			return oMiveVioInfoDocument;
		}
		/// <summary>
		/// Counts the versions of one document, to pair with SelectDocumentVersionPaging.
		/// </summary>
		public int SelectDocumentVersionCount(int iDocumentId)
		{
			int iDocumentVersionCount = DataProvider.Instance().SelectDocumentVersionCount(iDocumentId);
			return iDocumentVersionCount;
		}
		public ArrayList SelectDocumentVersionByDocumentId(int iDocumentId)
		{
			ArrayList colDocumentVersions = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentVersionByDocumentId(iDocumentId), typeof(MiveVioInfoDocument));
			return colDocumentVersions;
		}
		public ArrayList SelectDocumentVersionPaging(int iDocumentId, string sSortExpression, int iPageNumber, int iPageSize)
		{
			ArrayList colDocumentVersions = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentVersionPaging(iDocumentId, sSortExpression, iPageNumber, iPageSize), typeof(MiveVioInfoDocument));
			return colDocumentVersions;
		}
		/// <summary>
		/// Both date-and-user sets are explicit, so a version can keep the live document's upload
		/// and modify history. The return value is the new version's id, which
		/// SelectDocumentVersion and DeleteDocumentVersion take.
		/// </summary>
		public int InsertDocumentVersion(int iDocumentId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, DateTime dDocumentDateUploaded, int iDNNUserIDUploaded, string sDNNUserNameUploaded, string sDNNUserFullNameUploaded, DateTime dDocumentDateModified, int iDNNUserIDModified, string sDNNUserNameModified, string sDNNUserFullNameModified)
		{
			int iDocumentId_Version = DataProvider.Instance().InsertDocumentVersion(iDocumentId, sDocumentName, sDocumentNameInternal, sDocumentDescription, lDocumentSize, dDocumentDateUploaded, iDNNUserIDUploaded, sDNNUserNameUploaded, sDNNUserFullNameUploaded, dDocumentDateModified, iDNNUserIDModified, sDNNUserNameModified, sDNNUserFullNameModified);
			return iDocumentId_Version;
		}
		public void DeleteDocumentVersion(int iDocumentVersionId)
		{
			DataProvider.Instance().DeleteDocumentVersion(iDocumentVersionId);
		}
		#endregion DocumentVersion
		#region DocumentModerate
		/// <summary>
		/// Moderation rows are also read into MiveVioInfoDocument, so one type carries live,
		/// version and moderation rows.
		/// </summary>
		public MiveVioInfoDocument SelectDocumentModerate(int iDocumentModerateId)
		{
			MiveVioInfoDocument oMiveVioInfoDocument = (MiveVioInfoDocument)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectDocumentModerate(iDocumentModerateId), typeof(MiveVioInfoDocument));
			return oMiveVioInfoDocument;
		}
		/// <summary>
		/// Finds the moderation row linked to a live document id. Returns null when no row comes
		/// back.
		/// </summary>
		public MiveVioInfoDocument SelectDocumentModerateByDocumentId(int iDocumentId)
		{
			MiveVioInfoDocument oMiveVioInfoDocument = (MiveVioInfoDocument)DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().SelectDocumentModerateByDocumentId(iDocumentId), typeof(MiveVioInfoDocument));
			return oMiveVioInfoDocument;
		}
		/// <summary>
		/// Filters by user, portal, a timestamp window, a status integer, a moderator id and
		/// sDNNUserRoles. sDNNUserRoles is one string of roles whose format the provider defines.
		/// SelectDocumentModeratePaging takes the same filters.
		/// </summary>
		public int SelectDocumentModerateCount(int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, int iDocumentModerateStatus, int iDNNUserIdMod, string sDNNUserRoles)
		{
			int iDocumentModerateCount = DataProvider.Instance().SelectDocumentModerateCount(iDNNUserId, iPortalId, oDocumentStatsTimestampStart, oDocumentStatsTimestampEnd, iDocumentModerateStatus, iDNNUserIdMod, sDNNUserRoles);
			return iDocumentModerateCount;
		}
		public ArrayList SelectDocumentModeratePaging(int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize, int iDocumentModerateStatus, int iDNNUserIdMod, string sDNNUserRoles)
		{
			ArrayList colDocumentModerates = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentModeratePaging(iDNNUserId, iPortalId, oDocumentStatsTimestampStart, oDocumentStatsTimestampEnd, sSortExpression, iPageNumber, iPageSize, iDocumentModerateStatus, iDNNUserIdMod, sDNNUserRoles), typeof(MiveVioInfoDocument));
			return colDocumentModerates;
		}
		public void UpdateDocumentModerate(int iDocumentModerateId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName, XSSecurity.DocumentModerateStatus iDocumentModerateStatus)
		{
			// Convert.ToInt32 turns the enum into its underlying integer: a member declared as 2
			// is passed as 2. Renumbering the enum therefore changes what stored rows mean.
			DataProvider.Instance().UpdateDocumentModerate(iDocumentModerateId, iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName, Convert.ToInt32(iDocumentModerateStatus));
		}
		/// <summary>
		/// iDocumentId links the moderation row to a live document. The return value is the
		/// moderation row's own id, which the other moderation methods take.
		/// </summary>
		public int InsertDocumentModerate(int iDocumentId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName, XSSecurity.DocumentModerateStatus iDocumentModerateStatus)
		{
			int iDocumentId_Mod = DataProvider.Instance().InsertDocumentModerate(iDocumentId, iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, lDocumentSize, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName, Convert.ToInt32(iDocumentModerateStatus));
			return iDocumentId_Mod;
		}
		public void DeleteDocumentModerate(int iDocumentModerateId)
		{
			DataProvider.Instance().DeleteDocumentModerate(iDocumentModerateId);
		}
		#endregion
		#region Document_Track
		public ArrayList SelectDocumentTrack(int iDocumentId)
		{
			ArrayList colDocumentTracks = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentTrack(iDocumentId), typeof(MiveVioInfoDocumentTrack));
			return colDocumentTracks;
		}
		public int SelectDocumentTrackCount(int iFolderId, int iDNNUserId, int iPortalId)
		{
			int iDocumentTrackUserCount = DataProvider.Instance().SelectDocumentTrackCount(iFolderId, iDNNUserId, iPortalId);
			return iDocumentTrackUserCount;
		}
		public ArrayList SelectDocumentTrackPaging(int iFolderId, int iDNNUserId, int iPortalId, string sSortExpression, int iPageNumber, int iPageSize)
		{
			// Rows are mapped onto MiveVioInfoDocumentStats, not onto MiveVioInfoDocumentTrack as
			// in SelectDocumentTrack, so callers of the two methods read different types.
			ArrayList colDocumentTracks = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentTrackPaging(iFolderId, iDNNUserId, iPortalId, sSortExpression, iPageNumber, iPageSize), typeof(MiveVioInfoDocumentStats));
			return colDocumentTracks;
		}

		/// <summary>
		/// Adds a document and user pair to tracking. DeleteDocumentTrack removes the same pair.
		/// </summary>
		public void InsertDocumentTrack(int iDocumentId, int iDNNUserID)
		{
			DataProvider.Instance().InsertDocumentTrack(iDocumentId, iDNNUserID);
		}
		public void DeleteDocumentTrack(int iDocumentId, int iDNNUserID)
		{
			DataProvider.Instance().DeleteDocumentTrack(iDocumentId, iDNNUserID);
		}
		#endregion
		#region DocumentStats
		/// <summary>
		/// Takes only a timestamp, with no portal, folder or document id, so the provider alone
		/// decides which statistics rows it removes.
		/// </summary>
		public void DeleteStats(DateTime oStatsTimestamp)
		{
			DataProvider.Instance().DeleteStats(oStatsTimestamp);
		}

		public int SelectDocumentStatsCount(int iFolderId, int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd)
		{
			int iDocumentStatsCount = DataProvider.Instance().SelectDocumentStatsCount(iFolderId, iDNNUserId, iPortalId, oDocumentStatsTimestampStart, oDocumentStatsTimestampEnd);
			return iDocumentStatsCount;
		}

		public ArrayList SelectDocumentStatsPaging(int iFolderId, int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize)
		{
			ArrayList colDocumentStats = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentStatsPaging(iFolderId, iDNNUserId, iPortalId, oDocumentStatsTimestampStart, oDocumentStatsTimestampEnd, sSortExpression, iPageNumber, iPageSize), typeof(MiveVioInfoDocumentStats));
			return colDocumentStats;
		}

		/// <summary>
		/// Filters on one document, one user and a time window instead of a portal, and returns
		/// every matching row without paging.
		/// </summary>
		public ArrayList SelectDocumentStatsFK(int iDocumentId, int iDNNUserId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd)
		{
			ArrayList colDocumentStats = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectDocumentStatsFK(iDocumentId, iDNNUserId, oDocumentStatsTimestampStart, oDocumentStatsTimestampEnd), typeof(MiveVioInfoDocumentStats));
			return colDocumentStats;
		}
		#endregion DocumentStats
		#region FolderStats
		public int SelectFolderStatsCount(int iDNNUserId, int iPortalId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd)
		{
			int iFolderStatsCount = DataProvider.Instance().SelectFolderStatsCount(iDNNUserId, iPortalId, oFolderStatsTimestampStart, oFolderStatsTimestampEnd);
			return iFolderStatsCount;
		}

		public ArrayList SelectFolderStatsPaging(int iDNNUserId, int iPortalId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize)
		{
			ArrayList colFolderStats = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderStatsPaging(iDNNUserId, iPortalId, oFolderStatsTimestampStart, oFolderStatsTimestampEnd, sSortExpression, iPageNumber, iPageSize), typeof(MiveVioInfoFolderStats));
			return colFolderStats;
		}

		/// <summary>
		/// Folder form of the same read: one folder, one user and one time window, returning all
		/// matching rows mapped onto MiveVioInfoFolderStats.
		/// </summary>
		public ArrayList SelectFolderStatsFK(int iFolderId, int iDNNUserId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd)
		{
			ArrayList colFolderStats = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectFolderStatsFK(iFolderId, iDNNUserId, oFolderStatsTimestampStart, oFolderStatsTimestampEnd), typeof(MiveVioInfoFolderStats));
			return colFolderStats;
		}
		#endregion #FolderStats
		#region #CategoryStats
		public int SelectCategoryStatsCount(int iDNNUserId, int iPortalId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd)
		{
			int iCategoryStatsCount = DataProvider.Instance().SelectCategoryStatsCount(iDNNUserId, iPortalId, oCategoryStatsTimestampStart, oCategoryStatsTimestampEnd);
			return iCategoryStatsCount;
		}

		public ArrayList SelectCategoryStatsPaging(int iDNNUserId, int iPortalId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize)
		{
			ArrayList colCategoryStats = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryStatsPaging(iDNNUserId, iPortalId, oCategoryStatsTimestampStart, oCategoryStatsTimestampEnd, sSortExpression, iPageNumber, iPageSize), typeof(MiveVioInfoCategoryStats));
			return colCategoryStats;
		}

		/// <summary>
		/// Category form of the same read, mapping its rows onto MiveVioInfoCategoryStats.
		/// </summary>
		public ArrayList SelectCategoryStatsFK(int iCategoryId, int iDNNUserId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd)
		{
			ArrayList colCategoryStats = DotNetNuke.Common.Utilities.CBO.FillCollection(DataProvider.Instance().SelectCategoryStatsFK(iCategoryId, iDNNUserId, oCategoryStatsTimestampStart, oCategoryStatsTimestampEnd), typeof(MiveVioInfoCategoryStats));
			return colCategoryStats;
		}
		#endregion #CategoryStats
		#endregion Document
	}
}
