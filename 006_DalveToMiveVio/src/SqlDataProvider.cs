/*
 * Maps the document library's data calls onto SQL Server stored procedures through the Data Access
 * Application Block's SqlHelper, and keeps no state beyond three configuration values read when
 * the provider is built. A method returns one of three shapes: an open IDataReader for row sets,
 * an int or bool converted from the first column of the first row for new ids, counts and flags,
 * or nothing for writes. GetFullyQualifiedName builds the procedure name on every call, and every
 * DateTime argument passes through Date before it is sent. SqlHelper binds the values to the
 * procedure's parameters by position, so each argument list here must keep the exact order of that
 * procedure's parameters.
 */
using System;
using System.Data;

using DotNetNuke.Common.Utilities;
using Microsoft.ApplicationBlocks.Data;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// The document library's data provider for the site database: each method calls the stored
	/// procedure of its name (prefixed MiveVio_) with its arguments in order. Procedures and tables
	/// are made by MiveVio.SqlDataProvider. An empty date (DateTime.MinValue) is sent as NULL;
	/// Int32.MinValue stands for "all" or "none" as the callers use it.
	/// The security strings of the Update...Assoc methods hold one entry per role or user,
	/// separated by ';', with its name (or user id) and then 1 or 0 for each right, separated by
	/// '|': View|Add|Edit|Delete|Track|Moderate|ChangeSecurity|AddDoc|EditDoc|TrackDoc for
	/// folders, View|Add|Edit|Delete|Moderate|ChangeSecurity for categories.
	/// </summary>
	public class SqlDataProvider : DataProvider
	{
		#region Private Members
		/// <summary>
		/// The prefix goes after the object qualifier, not before it, and the names given to
		/// GetFullyQualifiedName are only the part after the prefix, as in "SelectFolder".
		/// </summary>
		private const string ModuleQualifier = "MiveVio_";
		/// <summary>
		/// These three values are read once, in the constructor, and are never changed afterwards,
		/// so a provider instance keeps the connection and names it started with.
		/// </summary>
		private string _connectionString;
		private string _databaseOwner;
		private string _objectQualifier;
		#endregion

		#region Constructors
		public SqlDataProvider()
		{
			// The configuration is read here rather than on each call, so every method of one
			// instance uses the same connection string, owner and qualifier.
			_connectionString = Config.GetConnectionString();
			_databaseOwner = Config.GetDataBaseOwner();
			_objectQualifier = Config.GetObjectQualifer();
		}
		#endregion

		#region Properties
		/// <summary>
		/// The properties are read-only views of the fields; GetFullyQualifiedName and every data
		/// method read the values through them.
		/// </summary>
		public string ConnectionString
		{
			get { return _connectionString; }
		}

		public string DatabaseOwner
		{
			get { return _databaseOwner; }
		}

		public string ObjectQualifier
		{
			get { return _objectQualifier; }
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Joins the parts with no separator of its own, so any dot between owner and name must
		/// already end the owner value: with an owner of "dbo." and a qualifier of "dnn_",
		/// "SelectFolder" becomes "dbo.dnn_MiveVio_SelectFolder", and with an empty qualifier it
		/// becomes "dbo.MiveVio_SelectFolder".
		/// </summary>
		private string GetFullyQualifiedName(string sName)
		{
			return DatabaseOwner + ObjectQualifier + ModuleQualifier + sName;
		}

		/// <summary>
		/// DateTime equality compares ticks only, so DateTime.MinValue of any Kind turns into
		/// DBNull; any other value is returned unchanged, boxed as object so that both branches
		/// share one return type.
		/// </summary>
		private static object Date(DateTime oDate)
		{
			if (oDate == DateTime.MinValue)
				return DBNull.Value;
			return oDate;
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Reader methods hand back the reader still open; it holds its database connection until
		/// the caller closes or disposes it, so a caller that stops reading early must still close
		/// it.
		/// </summary>
		public override IDataReader SelectFolder(int iFolderID, int iDNNUserId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolder"), iFolderID, iDNNUserId);
		}

		public override IDataReader SelectFolderByFolderName(int iFolderParentId, string sFolderName)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderByFolderName"), iFolderParentId, sFolderName);
		}

		/// <summary>
		/// The library page's setup treats a missing root as a first visit: it creates the
		/// directory, inserts the folder with parent -1, writes its role rights and then rebuilds
		/// the folders of the portal.
		/// </summary>
		public override IDataReader SelectFolderRoot(int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderRoot"), iPortalId);
		}

		/// <summary>
		/// With bWithLevel true the rows carry a FolderLevel, which the library page turns into one
		/// "... " prefix per level below the first, so a folder named "Reports" at level 3 is
		/// listed as "... ... Reports".
		/// </summary>
		public override IDataReader SelectFolderAll(bool bWithLevel, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderAll"), bWithLevel, iPortalId);
		}

		public override IDataReader SelectFolderChildrenAll(int iFolderId, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderChildrenAll"), iFolderId, iPortalId);
		}

		public override IDataReader SelectFolderAndChildrenAll(bool bWithLevel, int iFolderId, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderAndChildrenAll"), bWithLevel, iFolderId, iPortalId);
		}

		public override IDataReader SelectFolderChildren1Level(int iFolderId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderChildren1Level"), iFolderId);
		}

		public override IDataReader SelectFolderParents(int iFolderId, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderParents"), iFolderId, iPortalId);
		}

		public override IDataReader SelectFolderByDirectKey(string sFolderDirectKey, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderByDirectKey"), sFolderDirectKey, iPortalId);
		}

		/// <summary>
		/// ExecuteScalar returns the first column of the first row; Convert.ToBoolean turns no row
		/// (null) into false and a nonzero number into true, while a NULL value (DBNull) throws
		/// InvalidCastException.
		/// </summary>
		public override bool SelectFolderModerate(int iFolderId, int iPortalId)
		{
			return Convert.ToBoolean(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectFolderModerate"), iFolderId, iPortalId));
		}

		public override bool SelectFolderModerateAll(string sDNNRoleName, int iDNNUserId, int iPortalId)
		{
			return Convert.ToBoolean(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectFolderModerateAll"), sDNNRoleName, iDNNUserId, iPortalId));
		}

		/// <summary>
		/// The new folder id is read from the first column of the procedure's result, and if the
		/// procedure selects nothing, Convert.ToInt32 of null gives 0 instead of an error. The
		/// library page inserts its root with parent -1, both flags false and an empty direct key,
		/// and then uses the returned id for the role rights.
		/// </summary>
		public override int InsertFolder(int iFolderParentId, string sFolderName, string sFolderPath, bool bFolderInheritSecurity, bool bFolderDirectViewOnly, string sFolderDirectKey, int iPortalId)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("InsertFolder"), iFolderParentId, sFolderName, sFolderPath, bFolderInheritSecurity, bFolderDirectViewOnly, sFolderDirectKey, iPortalId));
		}

		public override void UpdateFolder(int iFolderId, int iFolderParentId, string sFolderName, string sFolderPath, bool bFolderInheritSecurity, bool bFolderDirectViewOnly, string sFolderDirectKey, int iPortalId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateFolder"), iFolderId, iFolderParentId, sFolderName, sFolderPath, bFolderInheritSecurity, bFolderDirectViewOnly, sFolderDirectKey, iPortalId);
		}

		public override void DeleteFolder(int iFolderId, int iPortalId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteFolder"), iFolderId, iPortalId);
		}

		public override void DeleteFolderAll(int iPortalId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteFolderAll"), iPortalId);
		}

		/// <summary>
		/// The library page calls this only after the root folder row and its role rights are both
		/// written, in that order.
		/// </summary>
		public override void FolderRebuild(int iPortalId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("FolderRebuild"), iPortalId);
		}

		/// <summary>
		/// The library page logs a folder view only when the user may view the folder and the bind
		/// asks for logging, so the rebind after a track command, which passes false, adds no row;
		/// an anonymous visitor's id, -1 in DotNetNuke, goes through as it is.
		/// </summary>
		public override void InsertFolderStats(int iFolderId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("InsertFolderStats"), iFolderId, iTabModuleId, iDNNUserId, sDNNUserFullName);
		}

		public override IDataReader SelectFolderDNNRoleAssocByFolderId(int iFolderId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderDNNRoleAssocByFolderId"), iFolderId);
		}

		/// <summary>
		/// The library page's root entry "All Users|1|0|0|0|0|0|0|0|0|0;Registered
		/// Users|1|1|0|0|1|0|0|1|1|1" grants all users View only, and registered users View, Add,
		/// Track, AddDoc, EditDoc and TrackDoc. The whole string goes in one parameter, and the
		/// procedure does the splitting.
		/// </summary>
		public override void UpdateFolderDNNRoleAssoc(int iFolderId, string sSecurityInfo)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateFolderDNNRoleAssoc"), iFolderId, sSecurityInfo);
		}

		public override IDataReader SelectFolderDNNUserAssocByFolderId(int iFolderId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderDNNUserAssocByFolderId"), iFolderId);
		}

		/// <summary>
		/// This overload is the one method whose procedure name differs from its own, with
		/// "Inherit" added; it sends the inherit flag as a second value.
		/// </summary>
		public override IDataReader SelectFolderDNNUserAssocByFolderId(int iFolderId, bool bFolderInheritSecurity)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderDNNUserAssocByFolderIdInherit"), iFolderId, bFolderInheritSecurity);
		}

		public override void InsertFolderDNNUserAssoc(int iFolderId, int iDNNUserId, string sDNNUserName)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("InsertFolderDNNUserAssoc"), iFolderId, iDNNUserId, sDNNUserName);
		}

		public override void DeleteFolderDNNUserAssoc(int iFolderId, int iDNNUserId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteFolderDNNUserAssoc"), iFolderId, iDNNUserId);
		}

		public override void UpdateFolderDNNUserAssoc(int iFolderId, string sSecurityInfo)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateFolderDNNUserAssoc"), iFolderId, sSecurityInfo);
		}

		public override void InsertFolderTrack(int iFolderId, int iDNNUserID)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("InsertFolderTrack"), iFolderId, iDNNUserID);
		}

		public override void DeleteFolderTrack(int iFolderId, int iDNNUserID)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteFolderTrack"), iFolderId, iDNNUserID);
		}

		public override IDataReader SelectCategory(int iCategoryID)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategory"), iCategoryID);
		}

		public override IDataReader SelectCategoryByCategoryName(int iCategoryParentId, string sCategoryName)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryByCategoryName"), iCategoryParentId, sCategoryName);
		}

		/// <summary>
		/// The category list works like the folder list: with bWithLevel true the library page
		/// reads CategoryLevel and adds one "... " per level below the first.
		/// </summary>
		public override IDataReader SelectCategoryAll(bool bWithLevel, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryAll"), bWithLevel, iPortalId);
		}

		public override IDataReader SelectCategoryChildrenAll(int iCategoryId, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryChildrenAll"), iCategoryId, iPortalId);
		}

		public override IDataReader SelectCategoryAndChildrenAll(bool bWithLevel, int iCategoryId, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryAndChildrenAll"), bWithLevel, iCategoryId, iPortalId);
		}

		public override IDataReader SelectCategoryChildren1Level(int iCategoryId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryChildren1Level"), iCategoryId);
		}

		public override IDataReader SelectCategoryByDocumentId(int iDocumentId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryByDocumentId"), iDocumentId);
		}

		public override IDataReader SelectCategoryByDocumentModerateId(int iDocumentModerateId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryByDocumentModerateId"), iDocumentModerateId);
		}

		public override IDataReader SelectCategoryByDirectKey(string sCategoryDirectKey, int iPortalId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryByDirectKey"), sCategoryDirectKey, iPortalId);
		}

		/// <summary>
		/// Unlike InsertFolder, this takes no path argument; the new category id is read from the
		/// result the same way, with 0 if no row comes back.
		/// </summary>
		public override int InsertCategory(int iCategoryParentId, string sCategoryName, bool bCategoryInheritSecurity, bool bCategoryDirectViewOnly, string sCategoryDirectKey, int iPortalId)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("InsertCategory"), iCategoryParentId, sCategoryName, bCategoryInheritSecurity, bCategoryDirectViewOnly, sCategoryDirectKey, iPortalId));
		}

		public override void UpdateCategory(int iCategoryId, int iCategoryParentId, string sCategoryName, bool bCategoryInheritSecurity, bool bCategoryDirectViewOnly, string sCategoryDirectKey, int iPortalId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateCategory"), iCategoryId, iCategoryParentId, sCategoryName, bCategoryInheritSecurity, bCategoryDirectViewOnly, sCategoryDirectKey, iPortalId);
		}

		public override void DeleteCategory(int iCategoryId, int iPortalId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteCategory"), iCategoryId, iPortalId);
		}

		public override void CategoryRebuild(int iPortalId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("CategoryRebuild"), iPortalId);
		}

		public override void InsertCategoryStats(int iCategoryId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("InsertCategoryStats"), iCategoryId, iTabModuleId, iDNNUserId, sDNNUserFullName);
		}

		public override IDataReader SelectCategoryDNNRoleAssocByCategoryId(int iCategoryID)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryDNNRoleAssocByCategoryId"), iCategoryID);
		}

		/// <summary>
		/// A category entry carries six flags rather than ten, so "Registered Users|1|0|0|0|0|0"
		/// grants View and nothing else.
		/// </summary>
		public override void UpdateCategoryDNNRoleAssoc(int iCategoryId, string sSecurityInfo)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateCategoryDNNRoleAssoc"), iCategoryId, sSecurityInfo);
		}

		/// <summary>
		/// The id is read as a folder id when bIsFolder is true and as a category id otherwise; a
		/// caller that pages should send the same id and flags here and to SelectDocumentPaging, so
		/// that the count and the rows describe the same set.
		/// </summary>
		public override int SelectDocumentCount(int iFolderOrCategoryID, bool bIsFolder, bool bIsFlatView)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectDocumentCount"), iFolderOrCategoryID, bIsFolder, bIsFlatView));
		}

		/// <summary>
		/// The library page asks for page 1 with a page size of Int32.MaxValue, sorted by
		/// "DocumentName ASC", with the flat view off, which brings the whole list back in one
		/// page; the sort expression goes to the procedure as a plain parameter value.
		/// </summary>
		public override IDataReader SelectDocumentPaging(int iFolderOrCategoryID, string sSortExpression, int iPageNumber, int iPageSize, bool bIsFolder, bool bIsFlatView, int iDNNUserID)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentPaging"), iFolderOrCategoryID, sSortExpression, iPageNumber, iPageSize, bIsFolder, bIsFlatView, iDNNUserID);
		}

		public override IDataReader SelectDocument(int iDocumentId, int iDNNUserId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocument"), iDocumentId, iDNNUserId);
		}

		public override IDataReader SelectDocumentByFolderId(int iFolderId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentByFolderId"), iFolderId);
		}

		public override IDataReader SelectDocumentByDocumentName(string sDocumentName, int iFolderId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentByDocumentName"), sDocumentName, iFolderId);
		}

		/// <summary>
		/// All category ids of the document travel in the single sCategoryIDs string, and the
		/// returned int is the new document id, read the same way as InsertFolder's.
		/// </summary>
		public override int InsertDocument(int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("InsertDocument"), iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, lDocumentSize, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName));
		}

		public override void UpdateDocument(int iDocumentId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateDocument"), iDocumentId, iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName);
		}

		/// <summary>
		/// Both dates pass through Date, so DateTime.MinValue in either one reaches the procedure
		/// as NULL, while the user id and names next to it are still sent as given.
		/// </summary>
		public override void UpdateDocumentFromVersion(int iDocumentId, string sDocumentName, string sDocumentDescription, long lDocumentSize, DateTime dDocumentDateUploaded, int iDNNUserIDUploaded, string sDNNUserNameUploaded, string sDNNUserFullNameUploaded, DateTime dDocumentDateModified, int iDNNUserIDModified, string sDNNUserNameModified, string sDNNUserFullNameModified)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateDocumentFromVersion"), iDocumentId, sDocumentName, sDocumentDescription, lDocumentSize, Date(dDocumentDateUploaded), iDNNUserIDUploaded, sDNNUserNameUploaded, sDNNUserFullNameUploaded, Date(dDocumentDateModified), iDNNUserIDModified, sDNNUserNameModified, sDNNUserFullNameModified);
		}

		/// <summary>
		/// bSecureFiles is a plain bool here; the library page sets its own secure-files flag from
		/// the module setting xsdl_SecureFiles, and only for the text "True", in any letter case.
		/// </summary>
		public override void UpdateDocumentNames(int iPortalId, string sDocumentExtension, bool bSecureFiles)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateDocumentNames"), iPortalId, sDocumentExtension, bSecureFiles);
		}

		public override void DeleteDocument(int iDocumentId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteDocument"), iDocumentId);
		}

		public override void InsertDocumentStats(int iDocumentId, int iTabModuleId, int iDNNUserId, string sDNNUserFullName)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("InsertDocumentStats"), iDocumentId, iTabModuleId, iDNNUserId, sDNNUserFullName);
		}

		public override IDataReader SelectDocumentVersion(int iDocumentVersionId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentVersion"), iDocumentVersionId);
		}

		public override int SelectDocumentVersionCount(int iDocumentId)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectDocumentVersionCount"), iDocumentId));
		}

		public override IDataReader SelectDocumentVersionByDocumentId(int iDocumentId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentVersionByDocumentId"), iDocumentId);
		}

		public override IDataReader SelectDocumentVersionPaging(int iDocumentId, string sSortExpression, int iPageNumber, int iPageSize)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentVersionPaging"), iDocumentId, sSortExpression, iPageNumber, iPageSize);
		}

		/// <summary>
		/// Takes the twelve values of UpdateDocumentFromVersion plus the internal name in third
		/// place, thirteen in all, and returns the new version id read from the result.
		/// </summary>
		public override int InsertDocumentVersion(int iDocumentId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, DateTime dDocumentDateUploaded, int iDNNUserIDUploaded, string sDNNUserNameUploaded, string sDNNUserFullNameUploaded, DateTime dDocumentDateModified, int iDNNUserIDModified, string sDNNUserNameModified, string sDNNUserFullNameModified)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("InsertDocumentVersion"), iDocumentId, sDocumentName, sDocumentNameInternal, sDocumentDescription, lDocumentSize, Date(dDocumentDateUploaded), iDNNUserIDUploaded, sDNNUserNameUploaded, sDNNUserFullNameUploaded, Date(dDocumentDateModified), iDNNUserIDModified, sDNNUserNameModified, sDNNUserFullNameModified));
		}

		public override void DeleteDocumentVersion(int iDocumentVersionId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteDocumentVersion"), iDocumentVersionId);
		}

		public override IDataReader SelectDocumentModerate(int iDocumentModerateId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentModerate"), iDocumentModerateId);
		}

		public override IDataReader SelectDocumentModerateByDocumentId(int iDocumentId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentModerateByDocumentId"), iDocumentId);
		}

		/// <summary>
		/// Count and paging take the same filters in the same order, and paging adds the sort, page
		/// number and page size right after the two dates; if these lists are changed, both methods
		/// must change together.
		/// </summary>
		public override int SelectDocumentModerateCount(int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, int iDocumentModerateStatus, int iDNNUserIdMod, string sDNNUserRoles)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectDocumentModerateCount"), iDNNUserId, iPortalId, Date(oDocumentStatsTimestampStart), Date(oDocumentStatsTimestampEnd), iDocumentModerateStatus, iDNNUserIdMod, sDNNUserRoles));
		}

		public override IDataReader SelectDocumentModeratePaging(int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize, int iDocumentModerateStatus, int iDNNUserIdMod, string sDNNUserRoles)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentModeratePaging"), iDNNUserId, iPortalId, Date(oDocumentStatsTimestampStart), Date(oDocumentStatsTimestampEnd), sSortExpression, iPageNumber, iPageSize, iDocumentModerateStatus, iDNNUserIdMod, sDNNUserRoles);
		}

		public override void UpdateDocumentModerate(int iDocumentModerateId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName, int iDocumentModerateStatus)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("UpdateDocumentModerate"), iDocumentModerateId, iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName, iDocumentModerateStatus);
		}

		/// <summary>
		/// The document id comes first and has no prefix in its name; the int returned is the id of
		/// the new moderation row.
		/// </summary>
		public override int InsertDocumentModerate(int DocumentId, int iFolderId, string sDocumentName, string sDocumentNameInternal, string sDocumentDescription, long lDocumentSize, string sCategoryIDs, int iDNNUserID, string sDNNUserName, string sDNNUserFullName, int iDocumentModerateStatus)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("InsertDocumentModerate"), DocumentId, iFolderId, sDocumentName, sDocumentNameInternal, sDocumentDescription, lDocumentSize, sCategoryIDs, iDNNUserID, sDNNUserName, sDNNUserFullName, iDocumentModerateStatus));
		}

		public override void DeleteDocumentModerate(int iDocumentModerateId)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteDocumentModerate"), iDocumentModerateId);
		}

		public override IDataReader SelectDocumentTrack(int iDocumentId)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentTrack"), iDocumentId);
		}

		/// <summary>
		/// Count and paging begin with folder, user and portal in the same order, and paging adds
		/// the sort, page number and page size after them.
		/// </summary>
		public override int SelectDocumentTrackCount(int iFolderId, int iDNNUserId, int iPortalId)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectDocumentTrackCount"), iFolderId, iDNNUserId, iPortalId));
		}

		public override IDataReader SelectDocumentTrackPaging(int iFolderId, int iDNNUserId, int iPortalId, string sSortExpression, int iPageNumber, int iPageSize)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentTrackPaging"), iFolderId, iDNNUserId, iPortalId, sSortExpression, iPageNumber, iPageSize);
		}

		/// <summary>
		/// The library page calls this from the document list's command, with the document id
		/// parsed from the command argument and the current user id, and then rebinds without
		/// logging a view.
		/// </summary>
		public override void InsertDocumentTrack(int iDocumentId, int iDNNUserID)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("InsertDocumentTrack"), iDocumentId, iDNNUserID);
		}

		public override void DeleteDocumentTrack(int iDocumentId, int iDNNUserID)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteDocumentTrack"), iDocumentId, iDNNUserID);
		}

		/// <summary>
		/// The folder, user and portal come ahead of the dates, and the paging variant adds sort,
		/// page number and page size after them; an empty date on either side is sent as NULL.
		/// </summary>
		public override int SelectDocumentStatsCount(int iFolderId, int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectDocumentStatsCount"), iFolderId, iDNNUserId, iPortalId, Date(oDocumentStatsTimestampStart), Date(oDocumentStatsTimestampEnd)));
		}

		public override IDataReader SelectDocumentStatsPaging(int iFolderId, int iDNNUserId, int iPortalId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentStatsPaging"), iFolderId, iDNNUserId, iPortalId, Date(oDocumentStatsTimestampStart), Date(oDocumentStatsTimestampEnd), sSortExpression, iPageNumber, iPageSize);
		}

		public override IDataReader SelectDocumentStatsFK(int iDocumentId, int iDNNUserId, DateTime oDocumentStatsTimestampStart, DateTime oDocumentStatsTimestampEnd)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectDocumentStatsFK"), iDocumentId, iDNNUserId, Date(oDocumentStatsTimestampStart), Date(oDocumentStatsTimestampEnd));
		}

		/// <summary>
		/// Folder and category statistics take no folder or category id, only user, portal and the
		/// two dates, while the FK readers below take one id and one user.
		/// </summary>
		public override int SelectFolderStatsCount(int iDNNUserId, int iPortalId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectFolderStatsCount"), iDNNUserId, iPortalId, Date(oFolderStatsTimestampStart), Date(oFolderStatsTimestampEnd)));
		}

		public override IDataReader SelectFolderStatsPaging(int iDNNUserId, int iPortalId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderStatsPaging"), iDNNUserId, iPortalId, Date(oFolderStatsTimestampStart), Date(oFolderStatsTimestampEnd), sSortExpression, iPageNumber, iPageSize);
		}

		public override IDataReader SelectFolderStatsFK(int iFolderId, int iDNNUserId, DateTime oFolderStatsTimestampStart, DateTime oFolderStatsTimestampEnd)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectFolderStatsFK"), iFolderId, iDNNUserId, Date(oFolderStatsTimestampStart), Date(oFolderStatsTimestampEnd));
		}

		public override int SelectCategoryStatsCount(int iDNNUserId, int iPortalId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd)
		{
			return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("SelectCategoryStatsCount"), iDNNUserId, iPortalId, Date(oCategoryStatsTimestampStart), Date(oCategoryStatsTimestampEnd)));
		}

		public override IDataReader SelectCategoryStatsPaging(int iDNNUserId, int iPortalId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd, string sSortExpression, int iPageNumber, int iPageSize)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryStatsPaging"), iDNNUserId, iPortalId, Date(oCategoryStatsTimestampStart), Date(oCategoryStatsTimestampEnd), sSortExpression, iPageNumber, iPageSize);
		}

		public override IDataReader SelectCategoryStatsFK(int iCategoryId, int iDNNUserId, DateTime oCategoryStatsTimestampStart, DateTime oCategoryStatsTimestampEnd)
		{
			return (IDataReader)SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("SelectCategoryStatsFK"), iCategoryId, iDNNUserId, Date(oCategoryStatsTimestampStart), Date(oCategoryStatsTimestampEnd));
		}

		/// <summary>
		/// Takes a single date; DateTime.MinValue goes out as NULL, and what a NULL cutoff removes
		/// is decided by the procedure alone.
		/// </summary>
		public override void DeleteStats(DateTime oStatsTimestamp)
		{
			SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("DeleteStats"), Date(oStatsTimestamp));
		}
		#endregion
	}
}
