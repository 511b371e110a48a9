/*
 * Declares the abstract data-access contract for a document library: folders, categories,
 * documents with their versions, a moderation queue, tracking subscriptions and view statistics,
 * plus the role and user associations that hold their security. The static constructor creates a
 * single concrete provider once, through DotNetNuke's reflection helper. Because the field is
 * private, callers can only reach that provider through Instance(). Queries hand back an
 * IDataReader for the caller to consume, and a few return a scalar (a count, a moderation flag or
 * the int from an insert) or nothing. Most methods are scoped by portal id, and many also take the
 * current DotNetNuke user id.
 */
using System;
using System.Data;
using DotNetNuke;
using DotNetNuke.Framework;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// Summary description for DataProvider.
	/// </summary>
	public abstract class DataProvider
	{
		#region Private Members
		// singleton reference to the instantiated object 
		private static DataProvider objProvider = null;
		#endregion

		#region Constructors
		/// <summary>
		/// static constructor
		/// </summary>
		static DataProvider()
		{
			// Runs once per application domain, before the first access to any static member, so
			// Instance() never sees a provider that has not been created yet. If creation throws,
			// the type initializer fails, and every later use of DataProvider raises
			// TypeInitializationException.
			CreateProvider();
		}
		#endregion

		#region Shared/Static Methods
		// create provider
		private static void CreateProvider()
		{
            // The "data" provider type and this namespace let the reflection helper resolve the
            // configured concrete subclass. The cast throws InvalidCastException if the resolved
            // object does not derive from DataProvider.
            objProvider = (DataProvider)Reflection.CreateObject("data", "DalveTo.MiveVio", "");
        }

		// return the provider
		/// <summary>
		/// Static method to return data provider indentified in config
		/// </summary>
		public static DataProvider Instance() 
		{
			// Returns the one shared instance without locking, because the static constructor has
			// already assigned it, so every caller gets the same object.
			return objProvider;
		}
		#endregion
		
        #region Folder Methods

        /// <summary>
        /// Among the single-folder lookups, this is the only one that also takes a user id. The
        /// by-name lookup is keyed on the parent folder, and the by-key lookup on the portal.
        /// </summary>
        public abstract IDataReader SelectFolder(int iFolderID, int iDNNUserId);

        public abstract IDataReader SelectFolderByFolderName(int iFolderParentId, string sFolderName);

        public abstract IDataReader SelectFolderRoot(int iPortalId);

        public abstract IDataReader SelectFolderAll(bool bWithLevel, int iPortalId);

        public abstract IDataReader SelectFolderChildrenAll(int iFolderId, int iPortalId);

        public abstract IDataReader SelectFolderAndChildrenAll(bool bWithLevel, int iFolderId, int iPortalId);

        public abstract IDataReader SelectFolderChildren1Level(int iFolderId);

        public abstract IDataReader SelectFolderParents(int iFolderId, int iPortalId);

        public abstract IDataReader SelectFolderByDirectKey(string sFolderDirectKey, int iPortalId);

        /// <summary>
        /// Unlike the other folder queries, this one and the next return a bool directly rather
        /// than a reader. The next one takes a role name string together with a user id.
        /// </summary>
        public abstract bool SelectFolderModerate(int iFolderId, int iPortalId);
        public abstract bool SelectFolderModerateAll(string sDNNRoleName, int iDNNUserId, int iPortalId);

        /// <summary>
        /// InsertFolder and UpdateFolder take the same field list in the same order. Update adds
        /// the folder id in front and returns nothing, while Insert returns an int. Keep both
        /// signatures in step when a column is added.
        /// </summary>
        public abstract int InsertFolder(int iFolderParentId, string sFolderName, string sFolderPath, bool bFolderInheritSecurity, bool bFolderDirectViewOnly, string sFolderDirectKey, int iPortalId);

        public abstract void UpdateFolder(int iFolderId, int iFolderParentId, string sFolderName, string sFolderPath, bool bFolderInheritSecurity, bool bFolderDirectViewOnly, string sFolderDirectKey, int iPortalId);

        public abstract void DeleteFolder(int iFolderId, int iPortalId);

		/// <summary>
		/// Takes only the portal id, unlike DeleteFolder, which also takes a folder id.
		/// </summary>
		public abstract void DeleteFolderAll(int iPortalId);

        public abstract void FolderRebuild(int iPortalId);

        /// <summary>
        /// Records the tab module id and the user's full name exactly as passed, not just the user
        /// id.
        /// </summary>
        public abstract void InsertFolderStats(int iFolderId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName);
        #endregion

        #region Folder DNN Role Association Methods
        public abstract IDataReader SelectFolderDNNRoleAssocByFolderId(int iFolderId);

        /// <summary>
        /// The whole role security set for the folder travels as one string, sSecurityInfo. The
        /// user-association update below takes the same shape.
        /// </summary>
        public abstract void UpdateFolderDNNRoleAssoc(int iFolderId, string sSecurityInfo);
        #endregion
        
        #region Folder DNN User Association Methods
        public abstract IDataReader SelectFolderDNNUserAssocByFolderId(int iFolderId);
        /// <summary>
        /// This overload adds the folder's inherit-security flag to the folder id.
        /// </summary>
        public abstract IDataReader SelectFolderDNNUserAssocByFolderId(int iFolderId, bool bFolderInheritSecurity);

        /// <summary>
        /// Inserting needs the user name as well as both ids, while deleting is keyed on the two
        /// ids alone.
        /// </summary>
        public abstract void InsertFolderDNNUserAssoc(int iFolderId, int iDNNUserId, string sDNNUserName);

        public abstract void DeleteFolderDNNUserAssoc(int iFolderId, int iDNNUserId);

        public abstract void UpdateFolderDNNUserAssoc(int iFolderId, string sSecurityInfo);
        #endregion
        
        #region Folder Track Methods
        public abstract void InsertFolderTrack(int iFolderId, int iDNNUserID);

        public abstract void DeleteFolderTrack(int iFolderId, int iDNNUserID);
		#endregion
		
        #region Category Methods

        public abstract IDataReader SelectCategory(int iCategoryID);

        public abstract IDataReader SelectCategoryByCategoryName(int iCategoryParentId, string sCategoryName);

        public abstract IDataReader SelectCategoryAll(bool bWithLevel, int iPortalId);

        public abstract IDataReader SelectCategoryChildrenAll(int iCategoryId, int iPortalId);

        public abstract IDataReader SelectCategoryAndChildrenAll(bool bWithLevel, int iCategoryId, int iPortalId);

        public abstract IDataReader SelectCategoryChildren1Level(int iCategoryId);

        public abstract IDataReader SelectCategoryByDocumentId(int iDocumentId);
		
        public abstract IDataReader SelectCategoryByDocumentModerateId(int iDocumentModerateId);
        
        public abstract IDataReader SelectCategoryByDirectKey(string sCategoryDirectKey, int iPortalId);

        /// <summary>
        /// Mirrors InsertFolder, except that categories carry no path argument.
        /// </summary>
        public abstract int InsertCategory(int iCategoryParentId, string sCategoryName, bool bCategoryInheritSecurity, bool bCategoryDirectViewOnly, string sCategoryDirectKey, int iPortalId);

        public abstract void UpdateCategory(int iCategoryId, int iCategoryParentId, string sCategoryName, bool bCategoryInheritSecurity, bool bCategoryDirectViewOnly, string sCategoryDirectKey, int iPortalId);

        public abstract void DeleteCategory(int iCategoryId, int iPortalId);
		
        public abstract void CategoryRebuild(int iPortalId);

        public abstract void InsertCategoryStats(int iCategoryId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName);
        #endregion

        #region Category DNN Role Association Methods
        public abstract IDataReader SelectCategoryDNNRoleAssocByCategoryId(int iCategoryID);

        public abstract void UpdateCategoryDNNRoleAssoc(int iCategoryId, string sSecurityInfo);
		#endregion
		
        #region Document Methods

        /// <summary>
        /// iFolderOrCategoryID is read as a folder id or a category id depending on bIsFolder. The
        /// paging call below takes the same id and both flags, and adds a sort expression, a page
        /// number, a page size and the user id.
        /// </summary>
        public abstract int SelectDocumentCount(int iFolderOrCategoryID, bool bIsFolder, bool bIsFlatView);

        public abstract IDataReader SelectDocumentPaging(int iFolderOrCategoryID, string sSortExpression, int iPageNumber, int iPageSize, bool bIsFolder, bool bIsFlatView, int iDNNUserID);

        public abstract IDataReader SelectDocument(int iDocumentId, int iDNNUserId);

        public abstract IDataReader SelectDocumentByFolderId(int iFolderId);

        public abstract IDataReader SelectDocumentByDocumentName(string sDocumentName, int iFolderId);

        /// <summary>
        /// sCategoryIDs carries all of the document's category ids in one string. The uploader is
        /// passed as an id, a user name and a full name.
        /// </summary>
        public abstract int InsertDocument(int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName);

        /// <summary>
        /// Takes no size argument. Of the document updates, only UpdateDocumentFromVersion accepts
        /// lDocumentSize, together with separate uploaded and modified date/user triples.
        /// </summary>
        public abstract void UpdateDocument(int iDocumentId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName);

        public abstract void UpdateDocumentFromVersion(int iDocumentId, string sDocumentName, string sDocumentDescription, long lDocumentSize, DateTime dDocumentDateUploaded, int iDNNUserIDUploaded, string sDNNUserNameUploaded, string sDNNUserFullNameUploaded, DateTime dDocumentDateModified, int iDNNUserIDModified, string sDNNUserNameModified, string sDNNUserFullNameModified);

        /// <summary>
        /// Works portal-wide from just an extension and the secure-files flag, rather than per
        /// document.
        /// </summary>
        public abstract void UpdateDocumentNames(int iPortalId, string sDocumentExtension, bool bSecureFiles);

        public abstract void DeleteDocument(int iDocumentId);

        public abstract void InsertDocumentStats(int iDocumentId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName);
        #endregion

        #region Document Version Methods

        public abstract IDataReader SelectDocumentVersion(int iDocumentVersionId);

        public abstract int SelectDocumentVersionCount(int iDocumentId);

        public abstract IDataReader SelectDocumentVersionByDocumentId(int iDocumentId);

        public abstract IDataReader SelectDocumentVersionPaging(int iDocumentId, string sSortExpression, int iPageNumber, int iPageSize);

        /// <summary>
        /// Takes the same fields as UpdateDocumentFromVersion plus the internal file name, and is
        /// keyed by the owning document id.
        /// </summary>
        public abstract int InsertDocumentVersion(int iDocumentId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, DateTime dDocumentDateUploaded, int iDNNUserIDUploaded, string sDNNUserNameUploaded, string sDNNUserFullNameUploaded, DateTime dDocumentDateModified, int iDNNUserIDModified, string sDNNUserNameModified, string sDNNUserFullNameModified);

        public abstract void DeleteDocumentVersion(int iDocumentVersionId);
        #endregion

        #region Document Moderate Methods

        public abstract IDataReader SelectDocumentModerate(int iDocumentModerateId);

        public abstract IDataReader SelectDocumentModerateByDocumentId(int iDocumentId);
		
        /// <summary>
        /// The count takes the same filters as SelectDocumentModeratePaging (user, portal, time
        /// window, status, moderator id, role string), without the sort and paging arguments.
        /// </summary>
        public abstract int SelectDocumentModerateCount(int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, int iDocumentModerateStatus, int iDNNUserIdMod, string sDNNUserRoles);
		
        public abstract IDataReader SelectDocumentModeratePaging(int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize, int iDocumentModerateStatus, int iDNNUserIdMod, string sDNNUserRoles);
		
        public abstract void UpdateDocumentModerate(int iDocumentModerateId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName, int iDocumentModerateStatus);
		
        /// <summary>
        /// Takes both the document id and the target folder id, along with the moderation status to
        /// store.
        /// </summary>
        public abstract int InsertDocumentModerate(int DocumentId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName, int iDocumentModerateStatus);

        public abstract void DeleteDocumentModerate(int iDocumentModerateId);
		#endregion
		
        #region Document Track Methods

        public abstract IDataReader SelectDocumentTrack(int iDocumentId);

        /// <summary>
        /// The count and paging calls share the folder, user and portal filters. The paging call
        /// adds sort, page number and page size.
        /// </summary>
        public abstract int SelectDocumentTrackCount(int iFolderId, int iDNNUserId, int iPortalId);

        public abstract IDataReader SelectDocumentTrackPaging(int iFolderId, int iDNNUserId, int iPortalId, string sSortExpression, int iPageNumber, int iPageSize);

        public abstract void InsertDocumentTrack(int iDocumentId, int iDNNUserID);

        public abstract void DeleteDocumentTrack(int iDocumentId, int iDNNUserID);
		#endregion
		
		#region Stats Methods

        /// <summary>
        /// Document, folder and category statistics each come as a Count, Paging and FK trio
        /// bounded by a start and end timestamp. Only the document trio filters by folder.
        /// </summary>
        public abstract int SelectDocumentStatsCount(int iFolderId, int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd);

        public abstract IDataReader SelectDocumentStatsPaging(int iFolderId, int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize);

        public abstract IDataReader SelectDocumentStatsFK(int iDocumentId, int iDNNUserId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd);

        public abstract int SelectFolderStatsCount(int iDNNUserId, int iPortalId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd);

        public abstract IDataReader SelectFolderStatsPaging(int iDNNUserId, int iPortalId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize);

        public abstract IDataReader SelectFolderStatsFK(int iFolderId, int iDNNUserId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd);

        public abstract int SelectCategoryStatsCount(int iDNNUserId, int iPortalId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd);

        public abstract IDataReader SelectCategoryStatsPaging(int iDNNUserId, int iPortalId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize);

        public abstract IDataReader SelectCategoryStatsFK(int iCategoryId, int iDNNUserId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd);

        /// <summary>
        /// Takes a single timestamp instead of a start and end pair like the queries above.
        /// </summary>
        public abstract void DeleteStats(DateTime oStatsTimestamp);
		#endregion
	}
}
