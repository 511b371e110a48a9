Imports System.Web
Imports System.Web.Caching
Imports System.Threading
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Services.Exceptions
Imports RalroRio.DNN.Modules.Publishing.DAL
Namespace Caching
	''' <remarks>
	''' handles the in memory cache of modules for the Article List and RSS reader module.
	''' </remarks>
	Public Class ListCaching
		''' <summary>
		''' Entries are keyed "ArticleList{ModuleID}_{SecondID}", for example module 415 with
		''' SecondID 0 gives "ArticleList415_0".
		''' </summary>
		Private Const CacheVarName As String = "ArticleList" '<- key in cache
		Private Shared cacheSynchronize As String = "ArticleList" ' <- Synchronisatie

		''' <summary>get the Articles of a ModuleID and a secondary Id from Cache</summary>
		''' <param name="PortalID">DNN need the portalid to get potention Setting for caching time</param>
		''' <param name="ModuleID">ModuleID of the instance of ArticleList or RSS module</param>
		''' <param name="SecondID"> For last it is a PortaliD for permenant caches it is a articlesId</param>
		''' <remarks>the method lock the thread while the cache is readen, does not need any PortalId
		''' except if module has been cloned.
		''' as cache sees portal alias as htats, CacheVarName</remarks>
		Public Shared Function GetModuleArticleListFromCache(ByVal PortalID As Integer, ByVal ModuleID As Integer, ByVal SecondID As Integer) As List(Of DAL.InfoArticle)
			' A caching time of zero or less disables reads. Callers get Nothing, exactly as on a
			' miss.
			If Not (Common.GetSystemCachingTime(PortalID)) > 0 Then
				Return Nothing
			End If

			Dim oArticleList As List(Of DAL.InfoArticle)

			Dim strCacheKey As String = cacheSynchronize & ModuleID
			SyncLock String.Intern(strCacheKey)

				Try
					' Any failure, such as a stored value of another type or no current
					' HttpContext, is treated as a miss.
					If Not (HttpContext.Current.Cache.Item(CacheVarName & ModuleID.ToString & "_" & SecondID.ToString) Is Nothing) Then
						oArticleList = CType(HttpContext.Current.Cache.Item(CacheVarName & ModuleID.ToString & "_" & SecondID.ToString), List(Of DAL.InfoArticle))
					Else
						oArticleList = Nothing
					End If
				Catch ex As Exception
					oArticleList = Nothing
				End Try
				Return oArticleList
			End SyncLock
		End Function
		''' <summary>Put Articles of a ModuleID in Cache</summary>
		''' <param name="PortalID">DNN need the portalid to get potention Setting for caching time</param>
		''' <param name="ModuleID">ModuleID of the instance of ArticleList or RSS module</param>
		''' <param name="SecondID"> For last it is a PortaliD for permenant caches it is a articlesId</param> 
		''' <remarks>
		''' the method lock the thread to occure while th cache is manipulate, or DNN check the cache cause an error.
		''' caches memory is looked each time a the cache variable is write
		''' as cache sees portal alias as htats, CacheVarName
		''' </remarks>
		Public Shared Sub PutModuleArticleListInCache(ByVal PortalID As Integer, ByVal oArticleList As List(Of DAL.InfoArticle), ByVal ModuleID As Integer, ByVal SecondID As Integer)
			Dim strCacheKey As String = cacheSynchronize & ModuleID

			Dim objCache As System.Web.Caching.Cache

			SyncLock String.Intern(strCacheKey)
				If Not (Common.GetSystemCachingTime(PortalID)) > 0 Then
					Return
				End If

				Try
					objCache = HttpContext.Current.Cache
					' An existing entry is never replaced here. To store a newer list, remove the
					' old one first. A Nothing list is not stored.
					If objCache.Item(CacheVarName & ModuleID.ToString & "_" & SecondID.ToString) Is Nothing Then
						If Not oArticleList Is Nothing Then
							' Absolute expiry: with a caching time of 20, the entry lives 20
							' minutes from insertion, whatever the reads. NotRemovable keeps it
							' from being evicted under memory pressure.
							objCache.Insert(CacheVarName & ModuleID.ToString & "_" & SecondID.ToString, oArticleList, Nothing, DateTime.Now.AddMinutes(Common.GetSystemCachingTime(PortalID)), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, Nothing)
						End If
					End If
				Catch ex As Exception

				End Try
			End SyncLock
		End Sub

		''' <summary>
		''' Shorthand for SecondID 0.
		''' </summary>
		Public Shared Function GetModuleArticleListFromCache(ByVal PortalID As Integer, ByVal ModuleID As Integer) As List(Of DAL.InfoArticle)
			Return GetModuleArticleListFromCache(PortalID, ModuleID, 0)
		End Function
		Public Shared Sub PutModuleArticleListInCache(ByVal PortalID As Integer, ByVal oArticleList As List(Of DAL.InfoArticle), ByVal ModuleID As Integer)
			PutModuleArticleListInCache(PortalID, oArticleList, ModuleID, 0)
		End Sub
		''' <summary>flush the Articles of a ModuleID from Cache</summary>
		''' <param name="ModuleID">ModuleID of the instance of ArticleList or RSS module</param>
		''' <remarks>the method lock the thread wile th cache is manipulate, or DNN check the cache cause an error
		''' as cache sees portal alias as htats, CacheVarName
		''' </remarks>
		Public Shared Sub RemoveModuleArticleListFromCache(ByVal ModuleID As Integer)
			' Only the SecondID 0 entry is removed. Entries stored under other SecondIDs stay
			' until they expire.
			Dim strCacheKey As String = cacheSynchronize & ModuleID
			Dim objCache As System.Web.Caching.Cache
			SyncLock String.Intern(strCacheKey)
				Try
					objCache = HttpContext.Current.Cache
					If (Not (objCache.Item(CacheVarName & ModuleID.ToString & "_" & CType(0, String)) Is Nothing)) Then
						objCache.Remove(CacheVarName & ModuleID.ToString & "_" & CType(0, String)) 'ca supprime
					End If
				Catch ex As Exception

				End Try
			End SyncLock
		End Sub
	End Class
	''' <remarks>
	''' handles the in memory cache Roles that have permission on Articles.
	''' </remarks>
	Public Class ArticlePermissionsCaching
		Private Const CacheVarName As String = "ArticleRoles" '<- key in cache
		Private Shared cacheSynchronize As String = "ArticleRoles" ' <- Synchronisatie

		''' <summary>
		''' PortalID is not used. The key is "ArticleRoles_{ArticleID}", for example
		''' "ArticleRoles_37". No lock is taken.
		''' </summary>
		Public Shared Function GetArticleRolesFromCache(ByVal PortalID As Integer, ByVal ArticleID As Integer) As List(Of String)
			If HttpContext.Current.Cache.Item(CacheVarName & "_" & ArticleID.ToString) Is Nothing Then
				Return Nothing
			End If
			Dim RolesList As List(Of String)
			Try
				RolesList = CType(HttpContext.Current.Cache.Item(CacheVarName & "_" & ArticleID.ToString), List(Of String))
			Catch ex As Exception
				Common.RecordException(ex)
				RolesList = Nothing
			End Try
			Return RolesList
		End Function
		Public Shared Sub PutArticleRolesInCache(ByVal PortalID As Integer, ByVal RolesList As List(Of String), ByVal ArticleID As Integer)
			Dim objCache As System.Web.Caching.Cache = HttpContext.Current.Cache
			Try
				' Insert overwrites any existing entry. The lifetime is ten times
				' DefaultSettingCachingTime in minutes, not the portal setting, so a value of 5
				' would give 50 minutes. A Nothing RolesList makes Insert throw, and that is
				' recorded here rather than passed to the caller.
				objCache.Insert(CacheVarName & "_" & ArticleID.ToString, RolesList, Nothing, DateTime.Now.AddMinutes(Common.DefaultSettingCachingTime * 10), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, Nothing)
			Catch ex As Exception
				Common.RecordException(ex)
			End Try
		End Sub
	End Class
End Namespace
