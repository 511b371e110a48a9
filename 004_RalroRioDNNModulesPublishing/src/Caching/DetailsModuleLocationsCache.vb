' Keeps, per portal, a record of whether each tab hosts a details module. The record is a
' dictionary from tab ID to Boolean, stored in the ASP.NET application cache under a key built
' from the portal ID. The put method creates or extends that dictionary and inserts it again with
' an absolute expiry. The get method looks a tab up and returns False when there is no HTTP
' context, no cache entry or no tab entry, or when an exception occurs. Both methods lock on the
' same shared object, so dictionary reads and additions do not interleave.
Imports System.Collections.Generic
Imports System.Web

Namespace Caching

    Public Class DetailsModuleLocationsCache
        '--- define name of cache vars ---
        Const CacheVarName As String = "DetailsModuleLocations"
        ''' <summary>
        ''' Shared lock for both methods; it guards the cached dictionary, which is one object
        ''' reused by every request for the portal.
        ''' </summary>
        Private Shared cacheSynchronize As String = "DetailsModuleLocations"
        ' get information from cache

        Public Shared Function GetDetailsModuleLocationsFromCache(ByVal PortalID As Integer, ByVal TabID As Integer) As Boolean

            Dim objDetailsTabsCache As Dictionary(Of Integer, Boolean)
            Dim result As Boolean = False

            'check for running in web or desktop app
            If Not HttpContext.Current Is Nothing Then

                ' get information from cache
                If Not HttpContext.Current.Cache("DetailsModuleLocations_" + PortalID.ToString) Is Nothing Then
                    Try
                        ' The cast throws if the entry holds some other type; the Catch below logs
                        ' the exception and the method returns False.
                        objDetailsTabsCache = CType(HttpContext.Current.Cache("DetailsModuleLocations_" + PortalID.ToString), Dictionary(Of Integer, Boolean))
                        If Not objDetailsTabsCache Is Nothing Then
                            SyncLock cacheSynchronize
                            ' A tab that was never recorded reads as False, exactly like a tab
                            ' recorded as not hosting the module, so callers cannot tell "unknown"
                            ' from "no".
                            If objDetailsTabsCache.ContainsKey(TabID) Then
                                result = objDetailsTabsCache(TabID)
                            Else
                                result = False
                            End If
                            End SyncLock
                        Else
                            result = False
                        End If
                    Catch ex As Exception
                        Common.RecordException(ex)
                        result = False
                    End Try
                Else
                    result = False
                End If
            Else
                result = False
            End If

            Return result
        End Function

        Public Shared Sub PutDetailsModuleLocationsInCache(ByVal IsOnTab As Boolean, ByVal PortalID As Integer, ByVal TabID As Integer)

            If Not HttpContext.Current Is Nothing Then
                Dim objCache As System.Web.Caching.Cache = HttpContext.Current.Cache
                Dim objDetailsTabsCache As Dictionary(Of Integer, Boolean)

                Try
                    ' The read, add and insert happen under one lock, so two requests for the same
                    ' portal cannot each build a fresh dictionary and lose the other's entry.
                    SyncLock cacheSynchronize
                    If Not objCache("DetailsModuleLocations_" + PortalID.ToString) Is Nothing Then
                        objDetailsTabsCache = CType(objCache("DetailsModuleLocations_" + PortalID.ToString), Dictionary(Of Integer, Boolean))
                        ' An existing tab entry is kept, not overwritten: a later call with a
                        ' different IsOnTab has no effect until the cache entry expires.
                        If Not objDetailsTabsCache.ContainsKey(TabID) Then
                            objDetailsTabsCache.Add(TabID, IsOnTab)
                        End If
                    Else
                        objDetailsTabsCache = New Dictionary(Of Integer, Boolean)
                        objDetailsTabsCache.Add(TabID, IsOnTab)
                    End If
                    ' Each insert restarts the absolute expiry at now plus ten times
                    ' Common.DefaultSettingCachingTime minutes, e.g. 20 gives 200 minutes;
                    ' NotRemovable keeps the entry from being evicted under memory pressure.
                    objCache.Insert("DetailsModuleLocations_" + PortalID.ToString, objDetailsTabsCache, Nothing, DateTime.Now.AddMinutes(Common.DefaultSettingCachingTime * 10), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, Nothing)
                    End SyncLock
                Catch ex As Exception
                    Common.RecordException(ex)
                End Try

            End If

        End Sub
    End Class

End Namespace
