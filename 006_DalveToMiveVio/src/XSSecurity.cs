using System;
using System.Collections;
using System.IO;
using System.Web;

using DotNetNuke.Common;
using DotNetNuke.Entities.Users;

using DalveTo.MiveVio;

namespace DalveTo
{
	/// <summary>
	/// Rights, paths and stored file names of the document library for the current user.
	/// The pages set the user and the portal root folder at the start of each request (the
	/// pop-up pages from their address and login); the values are kept for that request (for a
	/// scheduled task, for its thread).
	/// </summary>
	public class XSSecurity
	{
		#region Enums
		public enum DocumentModerateStatus
		{
			Submitted = 1,
			Approved = 2,
			Rejected = 3
		}
		#endregion

		#region Constants
		/// <summary>
		/// Extension added to stored file names when secure files are on, so the web server
		/// does not serve them directly.
		/// </summary>
		public const string SecureFileExtension = ".resources";

		private static readonly string[] MultimediaExtensions = { ".mp3", ".wma", ".wav", ".mid", ".ogg", ".mp4", ".m4v", ".avi", ".mpg", ".mpeg", ".wmv", ".mov", ".flv", ".swf" };
		private static readonly string[] FolderRights = { "view", "add", "edit", "delete", "track", "moderate", "changesecurity", "adddoc", "editdoc", "trackdoc" };
		private static readonly string[] CategoryRights = { "view", "add", "edit", "delete", "moderate", "changesecurity" };
		#endregion

		#region Request State
		[ThreadStatic]
		private static Hashtable _oThreadState;

		private static IDictionary State
		{
			get
			{
				if (HttpContext.Current != null)
					return HttpContext.Current.Items;
				if (_oThreadState == null)
					_oThreadState = new Hashtable();
				return _oThreadState;
			}
		}

		private static object Get(string sKey, object oDefault)
		{
			object oValue = State["XSSecurity." + sKey];
			return oValue == null ? oDefault : oValue;
		}

		private static void Set(string sKey, object oValue)
		{
			State["XSSecurity." + sKey] = oValue;
		}

		public static bool SecureFiles
		{
			get { return (bool)Get("SecureFiles", false); }
			set { Set("SecureFiles", value); }
		}

		/// <summary>
		/// Physical folder of the portal; the versions and the moderation queue are kept below it.
		/// </summary>
		public static string PortalRootFolder
		{
			get { return (string)Get("PortalRootFolder", ""); }
			set { Set("PortalRootFolder", value); }
		}

		public static int UserId
		{
			get { return (int)Get("UserId", -1); }
			set { Set("UserId", value); }
		}

		public static string UserName
		{
			get { return (string)Get("UserName", ""); }
			set { Set("UserName", value); }
		}

		public static string UserFullName
		{
			get { return (string)Get("UserFullName", ""); }
			set { Set("UserFullName", value); }
		}

		public static string[] UserRoles
		{
			get { return (string[])Get("UserRoles", null); }
			set { Set("UserRoles", value); }
		}

		public static string UserAdministratorRoleName
		{
			get { return (string)Get("UserAdministratorRoleName", ""); }
			set { Set("UserAdministratorRoleName", value); }
		}

		/// <summary>
		/// Unless a page set it, taken from the user of UserId.
		/// </summary>
		public static bool UserIsSuperUser
		{
			get
			{
				object oValue = Get("UserIsSuperUser", null);
				if (oValue != null)
					return (bool)oValue;
				UserInfo oUser = UserId < 0 ? null : UserController.GetUser(0, UserId, false);
				return oUser != null && oUser.IsSuperUser;
			}
			set { Set("UserIsSuperUser", value); }
		}
		#endregion

		#region Paths
		public static string VersioningFolderPath
		{
			get { return PortalRootFolder.TrimEnd('\\', '/') + @"\_versions"; }
		}

		public static string ModerateFolderPath
		{
			get { return PortalRootFolder.TrimEnd('\\', '/') + @"\_moderate"; }
		}

		/// <summary>
		/// Physical path of a folder of the library ("" when there is no such folder).
		/// </summary>
		public static string GetFolderPath(int iFolderId)
		{
			MiveVioInfoFolder oFolder = new MiveVioController().SelectFolder(iFolderId, UserId);
			return oFolder == null ? "" : oFolder.FolderPath;
		}
		#endregion

		#region File Names
		/// <summary>
		/// The name a file is stored under (a file name or a full path): with secure files on,
		/// the secure extension is added once.
		/// </summary>
		public static string GetFileNameInternal(string sFileName)
		{
			if (SecureFiles && !sFileName.EndsWith(SecureFileExtension, StringComparison.OrdinalIgnoreCase))
				return sFileName + SecureFileExtension;
			return sFileName;
		}

		/// <summary>
		/// The name shown for a stored file.
		/// </summary>
		public static string GetFileName(string sFileNameInternal)
		{
			if (sFileNameInternal.EndsWith(SecureFileExtension, StringComparison.OrdinalIgnoreCase))
				return sFileNameInternal.Substring(0, sFileNameInternal.Length - SecureFileExtension.Length);
			return sFileNameInternal;
		}

		public static bool IsMultimedia(string sFileName)
		{
			return Array.IndexOf(MultimediaExtensions, Path.GetExtension(sFileName ?? "").ToLower()) >= 0;
		}

		public static string URLDecode(string sValue)
		{
			return HttpUtility.UrlDecode(sValue);
		}
		#endregion

		#region Versioning
		/// <summary>
		/// Keeps the stored file of a document as a version before it is replaced: the file is
		/// copied to the versions folder and the document's current details are recorded.
		/// </summary>
		public static void SaveVersion(int iFolderId, string sFileName, string sFilePath, int iModuleId)
		{
			MiveVioController oController = new MiveVioController();
			MiveVioInfoDocument oDocument = oController.SelectDocumentByDocumentName(sFileName, iFolderId);
			if (oDocument == null || !File.Exists(sFilePath))
				return;
			if (!Directory.Exists(VersioningFolderPath))
				Directory.CreateDirectory(VersioningFolderPath);
			string sVersionName = oDocument.DocumentId + "_" + DateTime.Now.Ticks + "_" + oDocument.DocumentNameInternal;
			File.Copy(sFilePath, VersioningFolderPath + @"\" + sVersionName);
			oController.InsertDocumentVersion(oDocument.DocumentId, oDocument.DocumentName, sVersionName, oDocument.DocumentDescription, new FileInfo(sFilePath).Length,
				oDocument.DocumentDate_Uploaded, oDocument.DNNUserId_Uploaded, oDocument.DNNUserName_Uploaded, oDocument.DNNUserFullName_Uploaded,
				oDocument.DocumentDate_Modified, oDocument.DNNUserId_Modified, oDocument.DNNUserName_Modified, oDocument.DNNUserFullName_Modified);
		}
		#endregion

		#region Rights
		private static bool IsAdministrator
		{
			get
			{
				return UserIsSuperUser || (UserAdministratorRoleName != "" && IsInRole(UserAdministratorRoleName));
			}
		}

		private static bool IsInRole(string sRoleName)
		{
			if (string.Equals(sRoleName, "All Users", StringComparison.OrdinalIgnoreCase))
				return true;
			if (string.Equals(sRoleName, "Unauthenticated Users", StringComparison.OrdinalIgnoreCase))
				return UserId < 0;
			if (UserRoles != null)
				foreach (string sRole in UserRoles)
					if (string.Equals(sRole, sRoleName, StringComparison.OrdinalIgnoreCase))
						return true;
			return false;
		}

		private static Hashtable Rights(string[] sRights, bool bValue)
		{
			Hashtable oRights = new Hashtable();
			foreach (string sRight in sRights)
				oRights[sRight] = bValue;
			return oRights;
		}

		/// <summary>
		/// Adds the rights of one role or user entry; true when it grants any.
		/// </summary>
		private static bool Grant(Hashtable oRights, bool[] bFlags, string[] sRights)
		{
			bool bAny = false;
			for (int i = 0; i < sRights.Length; i++)
			{
				if (bFlags[i])
				{
					oRights[sRights[i]] = true;
					bAny = true;
				}
			}
			return bAny;
		}

		/// <summary>
		/// The current user's rights on a folder, taken from the nearest folder upwards that does
		/// not inherit its security: its role entries the user is in and its entry for the user.
		/// Administrators hold every right. Null when the user holds none.
		/// </summary>
		public static Hashtable GetUserFolderSecurity(int iFolderId)
		{
			MiveVioController oController = new MiveVioController();
			MiveVioInfoFolder oFolder = oController.SelectFolder(iFolderId, UserId);
			for (int iDepth = 0; oFolder != null && oFolder.FolderInheritSecurity && oFolder.FolderParentId > 0 && iDepth < 100; iDepth++)
				oFolder = oController.SelectFolder(oFolder.FolderParentId, UserId);
			if (oFolder == null)
				return null;
			if (IsAdministrator)
				return Rights(FolderRights, true);

			Hashtable oRights = Rights(FolderRights, false);
			bool bAny = false;
			foreach (MiveVioInfoFolderDNNRole oRole in oController.SelectFolderDNNRoleAssocByFolderId(oFolder.FolderId))
				if (IsInRole(oRole.DNNRoleName))
					bAny |= Grant(oRights, new bool[] { oRole.View, oRole.Add, oRole.Edit, oRole.Delete, oRole.Track, oRole.Moderate, oRole.ChangeSecurity, oRole.AddDoc, oRole.EditDoc, oRole.TrackDoc }, FolderRights);
			foreach (MiveVioInfoFolderDNNUser oUser in oController.SelectFolderDNNUserAssocByFolderId(oFolder.FolderId))
				if (UserId >= 0 && oUser.DNNUserId == UserId)
					bAny |= Grant(oRights, new bool[] { oUser.View, oUser.Add, oUser.Edit, oUser.Delete, oUser.Track, oUser.Moderate, oUser.ChangeSecurity, oUser.AddDoc, oUser.EditDoc, oUser.TrackDoc }, FolderRights);
			return bAny ? oRights : null;
		}

		/// <summary>
		/// The current user's rights on a category, taken like the folder rights from the nearest
		/// category upwards that does not inherit its security. Null when the user holds none.
		/// </summary>
		public static Hashtable GetUserCategorySecurity(int iCategoryId)
		{
			MiveVioController oController = new MiveVioController();
			MiveVioInfoCategory oCategory = oController.SelectCategory(iCategoryId);
			for (int iDepth = 0; oCategory != null && oCategory.CategoryInheritSecurity && oCategory.CategoryParentId > 0 && iDepth < 100; iDepth++)
				oCategory = oController.SelectCategory(oCategory.CategoryParentId);
			if (oCategory == null)
				return null;
			if (IsAdministrator)
				return Rights(CategoryRights, true);

			Hashtable oRights = Rights(CategoryRights, false);
			bool bAny = false;
			foreach (MiveVioInfoCategoryDNNRole oRole in oController.SelectCategoryDNNRoleAssocByCategoryId(oCategory.CategoryId))
				if (IsInRole(oRole.DNNRoleName))
					bAny |= Grant(oRights, new bool[] { oRole.View, oRole.Add, oRole.Edit, oRole.Delete, oRole.Moderate, oRole.ChangeSecurity }, CategoryRights);
			return bAny ? oRights : null;
		}
		#endregion

		#region Return Url
		/// <summary>
		/// The library's own parameters (names starting with "xs") of an address, to come back
		/// to the same view; null when it has none.
		/// </summary>
		public static Hashtable GetReturnUrlParameters(Uri oUrl)
		{
			System.Collections.Specialized.NameValueCollection oQuery = HttpUtility.ParseQueryString(oUrl.Query);
			Hashtable oParameters = new Hashtable();
			foreach (string sKey in oQuery.AllKeys)
				if (sKey != null && sKey.StartsWith("xs", StringComparison.OrdinalIgnoreCase))
					oParameters[sKey] = oQuery[sKey];
			return oParameters.Count > 0 ? oParameters : null;
		}

		public static string GetNavigateUrl(int iTabId, string sControlKey, Hashtable oParameters)
		{
			ArrayList oKeys = new ArrayList(oParameters.Keys);
			oKeys.Sort();
			string[] sParameters = new string[oKeys.Count];
			for (int i = 0; i < oKeys.Count; i++)
				sParameters[i] = oKeys[i] + "=" + HttpUtility.UrlEncode(Convert.ToString(oParameters[oKeys[i]]));
			return Globals.NavigateURL(iTabId, sControlKey, sParameters);
		}
		#endregion
	}
}

namespace DalveTo.MiveVio
{
	/// <summary>
	/// The library's rights under their former name (the controller files alias it).
	/// </summary>
	public class Security : DalveTo.XSSecurity
	{
	}
}
