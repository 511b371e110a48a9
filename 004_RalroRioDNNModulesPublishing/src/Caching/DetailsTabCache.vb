Imports System.Web

Namespace Caching

    Public Class DetailsTabCache
        '--- define name of cache vars ---
        Const CacheVarName As String = "DetailsTabCache"
        Private Shared cacheSynchronize As String = "DetailsTabCache"
        ' get information from cache

        Public Shared Function GetDetailsTabFromCache(ByVal PortalID As Integer) As Integer

            Dim iTemp As Integer

            SyncLock (cacheSynchronize)
                Try
                    If Not HttpContext.Current Is Nothing Then
                        'Get the current portal and see if a detail tab is designated
                        ' get information from cache
                        If Not HttpContext.Current.Cache("DetailsTabCache_" + PortalID.ToString) Is Nothing Then
                            ' CType unboxes the cached object; a non-integer entry throws, and the
                            ' Catch turns that into -1.
                            iTemp = CType(HttpContext.Current.Cache("DetailsTabCache_" + PortalID.ToString), Integer)
                            Return iTemp
                        Else
                            Return -1
                        End If
                    Else
                        Return -1
                    End If
                Catch ex As Exception
                    Return -1
                End Try
            End SyncLock

        End Function

        ' put the details tab id into the cache
        Public Shared Sub PutDetailsTabInCache(ByVal PortalID As Integer, ByVal TabID As Integer)

            SyncLock (cacheSynchronize)

                Try

                    If Not HttpContext.Current Is Nothing Then

                        Dim objCache As System.Web.Caching.Cache
                        objCache = HttpContext.Current.Cache

                        ' Insert replaces any earlier tab ID for the portal and restarts its
                        ' expiry; any exception is swallowed without logging.
                        objCache.Insert("DetailsTabCache_" + PortalID.ToString, TabID, Nothing, DateTime.Now.AddMinutes(Common.DefaultSettingCachingTime * 10), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, Nothing)

                    End If
                Catch ex As Exception
                End Try

            End SyncLock

        End Sub
    End Class

End Namespace
