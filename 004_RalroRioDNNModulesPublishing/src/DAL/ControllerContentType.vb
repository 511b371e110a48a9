' Keeps each portal's content types in the ASP.NET cache and serves lookups from it, while writes
' go to DataProvider. GetContentTypes is the cached read path. On a miss it loads the portal's
' list and stores it under a per-portal key, and on every call it hands back copies, which the
' lookup and filter methods then search. Each add, update and delete method clears that portal's
' entry through RemoveContentTypeCache, so the next read reloads from the database; UpdateSeInfo
' does so only when given an InfoContentType. SelectData and the SEO overrides connect this
' controller to the ISelectData interface and the ControllerBase contract.
Imports RalroRio.DNN.Modules.Publishing.Base

Namespace DAL
    Public Class ControllerContentType
        Inherits ControllerBase
        Implements ISelectData

        ''' <summary>
        ''' Prefix of the cache key; the portal ID is appended after an underscore, so portal 3 uses
        ''' "PFContentTypeCacheName_3".
        ''' </summary>
        Private PFContentTypeCacheName As String = "PFContentTypeCacheName"
        ''' <summary>
        ''' Drops the portal's cached list so the next GetContentTypes call reloads it from the
        ''' database; if there is no entry, nothing happens.
        ''' </summary>
        Private Function RemoveContentTypeCache(ByVal PortalID As Integer) As Integer
            Dim Cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache

            If Cache(PFContentTypeCacheName & "_" + PortalID.ToString()) IsNot Nothing Then
                Cache.Remove(PFContentTypeCacheName & "_" + PortalID.ToString())
            End If

        End Function

        ''' <summary>
        ''' The cache is cleared before the insert, so later reads reload a list that includes the
        ''' new row. The returned integer is whatever the provider's AddContentType_ returns.
        ''' </summary>
        Public Function AddContentType(ByVal objContentType_ As InfoContentType) As Integer
            RemoveContentTypeCache(objContentType_.PortalID)
            Return DataProvider.Instance().AddContentType_(objContentType_.Name, objContentType_.IconFile, objContentType_.ParentID, _
                objContentType_.IsSystemGenerated, objContentType_.PortalID, objContentType_.RalroRioModuleID, _
                objContentType_.Locale, objContentType_.SiblingID, _
                objContentType_.URLTitle, objContentType_.Title, objContentType_.Description, objContentType_.Keywords, objContentType_.HomepageTabID, _
                objContentType_.HeaderTemplate, objContentType_.ListTemplate, objContentType_.DetailTabID, objContentType_.DetailTemplate, objContentType_.VideoModuleID)
        End Function

        ''' <summary>
        ''' Same insert, but the three locale strings also go to the provider overload, placed after
        ''' DetailTemplate and before VideoModuleID.
        ''' </summary>
        Public Function AddContentType(ByVal objContentType_ As InfoContentType, ByVal AllLocaleString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
            RemoveContentTypeCache(objContentType_.PortalID)
            Return DataProvider.Instance().AddContentType_(objContentType_.Name, objContentType_.IconFile, objContentType_.ParentID, _
                    objContentType_.IsSystemGenerated, objContentType_.PortalID, objContentType_.RalroRioModuleID, _
                    objContentType_.Locale, objContentType_.SiblingID, _
                    objContentType_.URLTitle, objContentType_.Title, objContentType_.Description, objContentType_.Keywords, objContentType_.HomepageTabID, _
                    objContentType_.HeaderTemplate, objContentType_.ListTemplate, objContentType_.DetailTabID, objContentType_.DetailTemplate, AllLocaleString, DefaultLocale, CurrentLocale, _
                    objContentType_.VideoModuleID)
        End Function

        ''' <summary>
        ''' The provider decides between insert and update; unlike UpdateContentType, no ContentID
        ''' is passed here.
        ''' </summary>
        Public Function AddUpdateContentType(ByVal objContentType_ As InfoContentType) As Integer
            RemoveContentTypeCache(objContentType_.PortalID)
            Return DataProvider.Instance().AddUpdateContentType_(objContentType_.Name, objContentType_.IconFile, objContentType_.ParentID, _
                objContentType_.IsSystemGenerated, objContentType_.PortalID, objContentType_.RalroRioModuleID, objContentType_.Locale, _
                objContentType_.SiblingID, _
                objContentType_.URLTitle, objContentType_.Title, objContentType_.Description, objContentType_.Keywords, objContentType_.HomepageTabID, _
                objContentType_.HeaderTemplate, objContentType_.ListTemplate, objContentType_.DetailTabID, objContentType_.DetailTemplate, _
                objContentType_.VideoModuleID)
        End Function

        ''' <summary>
        ''' The cache key comes from the PortalID argument, not from the deleted row, so PortalID
        ''' must be the content type's own portal for its cached list to be cleared.
        ''' </summary>
        Public Sub DeleteContentType(ByVal ContentID As Integer, ByVal PortalID As Integer)
            RemoveContentTypeCache(PortalID)

            DataProvider.Instance().DeleteContentType_(ContentID)
        End Sub

        Public Sub AddContentTypesForNewLocales(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)

            ' Here the cache is cleared after the provider call, so the rows created for the new
            ' locales are picked up by the next read.
            DataProvider.Instance().AddContentTypesForNewLocales_(PortalID, NewLocaleString, DefaultLocale)
            RemoveContentTypeCache(PortalID)

        End Sub

        Public Sub UpdateContentType(ByVal objContentType_ As InfoContentType)
            ' The cache is cleared both before and after the write. A request that reloads the
            ' list between the first removal and the update would cache the old row, and the
            ' second removal throws that away.
            RemoveContentTypeCache(objContentType_.PortalID)
            DataProvider.Instance().UpdateContentType_(objContentType_.ContentID, objContentType_.Name, objContentType_.IconFile, objContentType_.ParentID, _
                objContentType_.IsSystemGenerated, objContentType_.PortalID, objContentType_.RalroRioModuleID, objContentType_.Locale, _
                objContentType_.SiblingID, _
                objContentType_.URLTitle, objContentType_.Title, objContentType_.Description, objContentType_.Keywords, objContentType_.HomepageTabID, _
                objContentType_.HeaderTemplate, objContentType_.ListTemplate, objContentType_.DetailTabID, objContentType_.DetailTemplate, objContentType_.VideoModuleID)
            RemoveContentTypeCache(objContentType_.PortalID)
        End Sub

        ''' <summary>
        ''' Does a linear search of the cached portal list. It returns Nothing when no content type
        ''' in that portal has the ID, including an ID that belongs to another portal.
        ''' </summary>
        Public Function GetContentType(ByVal ContentID As Integer, ByVal PortalID As Integer) As InfoContentType

            Dim ContentTypes As System.Collections.Generic.List(Of InfoContentType)
            ContentTypes = Nothing
            ContentTypes = GetContentTypes(PortalID)

            Dim ContentType As InfoContentType
            ContentType = Nothing
            For Each CT As InfoContentType In ContentTypes
                If CT.ContentID = ContentID Then
                    ContentType = CT
                    Exit For
                End If
            Next
            Return ContentType
        End Function

        ''' <summary>
        ''' Name and locale are compared without regard to case, so "News" with "EN-us" finds a row
        ''' stored as "news"/"en-US". The first match wins. Both arguments and each row's Name and
        ''' Locale must be non-Nothing, since ToLower is called on all of them.
        ''' </summary>
        Public Function GetContentTypeByName(ByVal Name As String, ByVal PortalID As Integer, ByVal Locale As String) As InfoContentType

            Dim ContentTypes As System.Collections.Generic.List(Of InfoContentType)
            ContentTypes = Nothing
            ContentTypes = GetContentTypes(PortalID)

            Dim ContentType As InfoContentType
            ContentType = Nothing
            For Each CT As InfoContentType In ContentTypes
                If CT.Name.ToLower() = Name.ToLower() And CT.Locale.ToLower() = Locale.ToLower() Then
                    ContentType = CT
                    Exit For
                End If
            Next
            Return ContentType
        End Function

        ''' <summary>
        ''' Builds a new list of new InfoContentType objects from the given ones. Callers can add to
        ''' or remove from the returned list, or set properties on its items, without touching the
        ''' shared cached objects.
        ''' </summary>
        Private Function getCopyContentTypes(ByVal ListConetntTypes As System.Collections.Generic.List(Of InfoContentType)) As System.Collections.Generic.List(Of InfoContentType)

            Dim lst As New System.Collections.Generic.List(Of InfoContentType)
            Dim itm As InfoContentType
            For Each o As InfoContentType In ListConetntTypes
                itm = New InfoContentType(o)
                lst.Add(itm)
            Next
            Return lst
        End Function

        Public Function GetContentTypes(ByVal PortalID As Integer) As System.Collections.Generic.List(Of InfoContentType)

            Dim ContentTypes As System.Collections.Generic.List(Of InfoContentType) = Nothing

            Dim Cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache

            ' For portal 3 this reads the key "PFContentTypeCacheName_3", the same key
            ' RemoveContentTypeCache clears.
            Dim Cached As Object = Cache(PFContentTypeCacheName & "_" + PortalID.ToString())
            If Cached IsNot Nothing Then

                ContentTypes = CType(Cached, Generic.List(Of InfoContentType))
                Return getCopyContentTypes(ContentTypes)
            Else

                ' On a miss, the DotNetNuke CBO helper maps the provider's reader to
                ' InfoContentType objects.
                ContentTypes = DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoContentType)(DataProvider.Instance().GetContentTypes_(PortalID))

                ' The list is inserted with no expiration or dependency, so it stays until
                ' RemoveContentTypeCache clears it or ASP.NET evicts it.
                Cache.Insert(PFContentTypeCacheName & "_" + PortalID.ToString(), ContentTypes)
                Return getCopyContentTypes(ContentTypes)

            End If

        End Function

        ''' <summary>
        ''' RalroRioModuleIDs is a comma-separated list, and pieces that are not integers are
        ''' skipped. For example, "3,x,7" keeps modules 3 and 7. An empty string gives no IDs and so
        ''' an empty result.
        ''' </summary>
        Public Function GetContentTypesToModule(ByVal PortalID As Integer, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As System.Collections.Generic.List(Of InfoContentType)

            Dim RawTemplateIDs() As String
            If Not String.IsNullOrEmpty(RalroRioModuleIDs) Then
                ' "-1" stands for every module of the portal and is replaced by a comma list of
                ' their IDs. For example, modules 3 and 7 give "3,7", and a portal with no modules
                ' gives "".
                If RalroRioModuleIDs = "-1" Then
                    Dim cm As New ControllerRalroRioModule

                    Dim Modules As System.Collections.Generic.List(Of InfoRalroRioModule) = cm.GetRalroRioModules(PortalID)
                    Dim NewModulesIDs As String = ""
                    Dim Delemiter As String = ""

                    For Each itm As InfoRalroRioModule In Modules
                        NewModulesIDs = NewModulesIDs & Delemiter & itm.RalroRioModuleID.ToString()
                        Delemiter = ","
                    Next
                    RalroRioModuleIDs = NewModulesIDs
                End If
            End If

            ' Split throws if RalroRioModuleIDs is Nothing.
            RawTemplateIDs = RalroRioModuleIDs.Split(",")

            Dim ModuleIDs As New System.Collections.Generic.List(Of Integer)
            Dim ModuleID As Integer
            For Each id As String In RawTemplateIDs
                ModuleID = -1
                If Integer.TryParse(id, ModuleID) Then
                    ModuleIDs.Add(ModuleID)
                End If
            Next

            Dim ContentTypes As System.Collections.Generic.List(Of InfoContentType)
            ContentTypes = Nothing
            ContentTypes = GetContentTypes(PortalID)

            Dim lct As New System.Collections.Generic.List(Of InfoContentType)
            For Each ct As InfoContentType In ContentTypes
                If ModuleIDs.Contains(ct.RalroRioModuleID) Then
                    ' The locale must match exactly, case included, unlike in
                    ' GetContentTypeByName.
                    If ct.Locale = Locale Then
                        lct.Add(ct)
                    End If
                End If
            Next

            Return lct
        End Function
        ''' <summary>
        ''' Returns every content type of the portal whose Locale equals the argument exactly,
        ''' across all modules, as copies taken from the cache.
        ''' </summary>
        Public Function GetContentTypesToLocale(ByVal PortalID As Integer, ByVal Locale As String) As System.Collections.Generic.List(Of InfoContentType)

            Dim ContentTypes As System.Collections.Generic.List(Of InfoContentType)
            ContentTypes = Nothing
            ContentTypes = GetContentTypes(PortalID)

            Dim lct As New System.Collections.Generic.List(Of InfoContentType)
            For Each ct As InfoContentType In ContentTypes

                If ct.Locale = Locale Then
                    lct.Add(ct)
                End If

            Next

            Return lct
        End Function

        ''' <summary>
        ''' Selects data for Content Types.
        ''' </summary>
        ''' <param name="PortalId"></param>
        ''' <param name="isadmin"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SelectData(ByVal PortalId As Integer, ByVal isadmin As Boolean, ByVal RalroRioModuleID As Integer, ByVal Locale As String) As Object Implements ISelectData.SelectData

            ' Only a positive module ID filters by module. Zero and negative values, -1 included,
            ' return all of the locale's content types, so the "-1" expansion in
            ' GetContentTypesToModule is never reached from here.
            If RalroRioModuleID > 0 Then
                Return GetContentTypesToModule(PortalId, CStr(RalroRioModuleID), Locale)
            Else
                Return GetContentTypesToLocale(PortalId, Locale)
            End If

        End Function


        Public Function GetAllSiblingContentTypesByContentTypeID(ByVal PortalID As Integer, ByVal ContentID As Integer) As System.Collections.Generic.List(Of InfoContentType)
            ' Goes to the database on every call and skips the portal cache, so the result is not
            ' a cached copy.
            Return DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoContentType)(DataProvider.Instance().GetAllSiblingContentTypesByContentID(PortalID, ContentID))
        End Function

        Public Overrides Function GetSeInfoById(ByVal EntityID As Integer, ByVal PortalId As Integer) As InfoObjectBase
            ' Reads through the cache, so it returns a copy, or Nothing when the ID is not in that
            ' portal.
            Return GetContentType(EntityID, PortalId)
        End Function
        Public Overrides Sub UpdateSeInfo(ByVal EntityID As Integer, ByVal infoObject As InfoObjectBase)
            ' The SEO fields are written first. The cache is cleared only when infoObject is an
            ' InfoContentType, because the portal ID is read from that type.
            DataProvider.Instance().UpdateContentTypeSeInfo_(EntityID, infoObject.SeDescription, infoObject.SeKeywords, infoObject.SeUrlTitle, infoObject.SeTitle, infoObject.HomepageTabID, infoObject.HeaderTemplate, infoObject.ListTemplate, infoObject.DetailTabID, infoObject.DetailTemplate, infoObject.VideoModuleID)
            Dim ContentType As InfoContentType = TryCast(infoObject, InfoContentType)
            If ContentType IsNot Nothing Then
                RemoveContentTypeCache(ContentType.PortalID)
            End If
        End Sub
    End Class

End Namespace
