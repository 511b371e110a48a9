' Builds links to publishing items (articles, authors, content types, categories, date ranges,
' issues) and caches each portal's tab list for those links. GetFriendlyUrlTitle picks a
' query-string key and a target tab from the item's runtime type. When no tab is set it falls back
' to the current tab and then to a portal-wide setting, and it appends any extra query string. It
' then either lets DNN build a plain NavigateURL or, when the host friendly-URL setting is on,
' builds a friendly URL. That URL uses the item's slug, the TabInfo found through DnnTabCaching
' and, on localized portals, the current culture's copy of that tab.
Imports RalroRio.DNN.Modules.Publishing.Common
Imports RalroRio.DNN.Modules.Publishing.DAL

Public Class CommonFriendlyUrls
    ''' <summary>
    ''' The two shorter overloads fill the missing arguments with Nothing and -1 and defer to the
    ''' full overload below.
    ''' </summary>
    Public Function GetFriendlyUrlTitle(ByVal obj As InfoObjectBase, ByVal CurrentTabId As Integer, ByVal PortalId As Integer) As String
        Return GetFriendlyUrlTitle(obj, CurrentTabId, PortalId, Nothing)
    End Function

    Public Function GetFriendlyUrlTitle(ByVal obj As InfoObjectBase, ByVal CurrentTabId As Integer, ByVal PortalId As Integer, ByVal additionalQueryString As String) As String
        Return GetFriendlyUrlTitle(obj, CurrentTabId, PortalId, additionalQueryString, -1, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' An obj of a type not matched below keeps an empty query key, so the query string is just its
    ''' IID, for example "42", and its tab starts at -1.
    ''' </summary>
    Public Function GetFriendlyUrlTitle(ByVal obj As InfoObjectBase, ByVal CurrentTabId As Integer, ByVal PortalId As Integer, ByVal additionalQueryString As String, ByVal parentId As Integer, ByVal parentObject As InfoObjectBase, ByVal parentController As ControllerBase) As String
        Dim url As String = ""
        Dim tabID As Integer = -1
        Dim urlQueryString As String = ""
        Dim globalSettingKey As GlobalSettingsKeys
        ' Articles and date ranges take DetailTabID, and every other matched type takes
        ' HomepageTabID. Each branch also picks the global setting consulted later, except the
        ' date-range branch, which leaves globalSettingKey at its default value.
        If TypeOf obj Is InfoArticle Then
            urlQueryString = "ArticleID="
            globalSettingKey = GlobalSettingsKeys.DefaultArticleDetailPage
            tabID = obj.DetailTabID
        ElseIf TypeOf obj Is InfoAuthor Then
            urlQueryString = "pfauthid="
            globalSettingKey = GlobalSettingsKeys.DefaultAuthorPage
            tabID = obj.HomepageTabID
        ElseIf TypeOf obj Is InfoContentType Then
            urlQueryString = "pfcontenttypeid="
            globalSettingKey = GlobalSettingsKeys.DefaultContentTypePage
            tabID = obj.HomepageTabID
        ElseIf TypeOf obj Is InfoArticleAuthor Then
            urlQueryString = "pfauthid="
            globalSettingKey = GlobalSettingsKeys.DefaultAuthorPage
            tabID = obj.HomepageTabID
        ElseIf TypeOf obj Is InfoCategory Then
            urlQueryString = "pfcatid="
            globalSettingKey = GlobalSettingsKeys.DefaultCategoryPage
            tabID = obj.HomepageTabID
        ElseIf TypeOf obj Is InfoArticleCategory Then
            urlQueryString = "pfcatid="
            globalSettingKey = GlobalSettingsKeys.DefaultCategoryPage
            tabID = obj.HomepageTabID
        ElseIf TypeOf obj Is InfoDateRange Then
            urlQueryString = "pfdateid="
            tabID = obj.DetailTabID
        ElseIf TypeOf obj Is InfoIssue Then
            tabID = obj.HomepageTabID
            urlQueryString = "IssueID="
            globalSettingKey = GlobalSettingsKeys.DefaultCategoryPage
        End If

        ' Key plus id: an article with IID 42 gives "ArticleID=42".
        urlQueryString = urlQueryString & obj.IID.ToString
        'If there is a tab specified page, and it doesn't exist, we set it back to the default
        If tabID <= 0 Then tabID = CurrentTabId
        'if the tabId <= 0, then the default article detail page is undefined, and the 
        'default article list tab should be used.  If the defaultArticleListTab is not defined,
        'then we set the tabId to be the current tab.
        If tabID <= 0 Then
            ' Reached only when both the item's tab and CurrentTabId are <= 0. A setting that
            ' parses to a positive id wins. One that parses to zero or less falls back to
            ' CurrentTabId, which is still <= 0, and an unparsable value leaves tabID unchanged.
            If Not (globalSettingKey = GlobalSettingsKeys.DefaultArticleListTemplate) Then
                Dim gs As New ControllerGlobalSettings
                Dim value As String = ""
                Dim tryId As Integer = 0
                value = gs.GetGlobalSettingLogical(PortalId, globalSettingKey)
                If Integer.TryParse(value, tryId) Then
                    If tryId > 0 Then
                        tabID = tryId
                    Else
                        tabID = CurrentTabId
                    End If
                End If
            End If
        End If

        ' Strips a leading '?' or '&' before joining with '&'; Trim also removes them from the
        ' end. For example, "?page=2" turns "ArticleID=42" into "ArticleID=42&page=2".
        If Not String.IsNullOrEmpty(additionalQueryString) Then
            If additionalQueryString.StartsWith("?") Then additionalQueryString = additionalQueryString.Trim("?"c)
            If additionalQueryString.StartsWith("&") Then additionalQueryString = additionalQueryString.Trim("&"c)
            urlQueryString &= "&" & additionalQueryString
        End If

        ' With the host friendly-URL setting off, DNN builds the URL from the tab id and query
        ' string alone.
        If Not HostFriendlyURLSetting() Then
            url = DotNetNuke.Common.NavigateURL(tabID, "", urlQueryString)
        Else
            Dim urlTitle As String = ""
            ' Prefers the stored SEO title, otherwise makes a slug from IText. ".aspx" is removed
            ' here because it is appended again when the URL is built.
            If Not String.IsNullOrEmpty(obj.SeUrlTitle) Then
                urlTitle = obj.SeUrlTitle
            Else
                urlTitle = CreateFriendlySlug(obj.IText).Replace(".aspx", "")
            End If

            Dim friendlyTab As DotNetNuke.Entities.Tabs.TabInfo = Nothing
            ' Linear search of the cached tab list; friendlyTab stays Nothing when tabID is not
            ' among the portal's tabs.
            Dim tabs As ArrayList = DnnTabCaching.GetTabsFromCache(PortalId)
            For Each aTab As DotNetNuke.Entities.Tabs.TabInfo In tabs
                If aTab.TabID = tabID Then
                    friendlyTab = aTab
                    Exit For
                End If
            Next

            'special case: dnn is configured for multilocale, but portal content is not localized
            'we need to provide a culture specifying dnn url in this case
            Dim con As New DotNetNuke.Entities.Portals.PortalController
            Dim aportal As DotNetNuke.Entities.Portals.PortalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings
            Dim portalType As Type = aportal.GetType
            ' Read by reflection, so cloProperty is Nothing when the PortalSettings type has no
            ' such property, and the localized branch is then skipped.
            Dim cloProperty As System.Reflection.PropertyInfo = portalType.GetProperty("ContentLocalizationEnabled")
            Dim isMultiLocaleEnabled As Boolean = False
            ' Only the flag filled in through the second argument is used; the returned string is
            ' discarded.
            Common.GetAllLocalesString(aportal, isMultiLocaleEnabled)

            If isMultiLocaleEnabled Then
                If Not cloProperty Is Nothing Then
                    Dim cloPropertyValue As Object = cloProperty.GetValue(aportal, Nothing)
                    Dim result As Boolean = False
                    Boolean.TryParse(cloPropertyValue.ToString, result)

                    If result Then

                        ' LocaleController is reached by reflection from the loaded DotNetNuke
                        ' assembly, and GetCurrentLocale is invoked with the portal id to get the
                        ' current Locale.
                        Dim [call] As System.Reflection.Assembly = System.Reflection.Assembly.Load("DotNetNuke")
                        Dim ltype As Type = [call].GetType("DotNetNuke.Services.Localization.LocaleController")

                        If Not ltype Is Nothing Then
                            Dim linstance As Object = Activator.CreateInstance(ltype)
                            Dim lgetCurrentLocale As System.Reflection.MethodInfo = ltype.GetMethod("GetCurrentLocale")
                            Dim alang As DotNetNuke.Services.Localization.Locale

                            alang = CType(lgetCurrentLocale.Invoke(linstance, New Object() {aportal.PortalId}), DotNetNuke.Services.Localization.Locale)
                            Dim tabCon As New DotNetNuke.Entities.Tabs.TabController
                            Dim tabtype As Type = tabCon.GetType
                            Dim gettabbyculture As System.Reflection.MethodInfo = tabtype.GetMethod("GetTabByCulture")


                            ' The localized path returns early only with a matched tab and a
                            ' GetTabByCulture method, linking to the culture-specific copy of the
                            ' tab. Otherwise control falls through to the generic path below.
                            If Not gettabbyculture Is Nothing AndAlso Not friendlyTab Is Nothing Then

                                Dim thetab As DotNetNuke.Entities.Tabs.TabInfo = CType(gettabbyculture.Invoke(tabCon, New Object() {friendlyTab.TabID, PortalId, alang}), DotNetNuke.Entities.Tabs.TabInfo)
                                Dim urlPath As String = "~/default.aspx?tabid=" & thetab.TabID & "&language=" & GetCurrentCulture() & "&" & urlQueryString
                                url = DotNetNuke.Common.FriendlyUrl(thetab, urlPath, urlTitle & ".aspx")
                                Return url
                            End If

                        End If
                    Else
                        'use default culture
                    End If
                End If
            End If
            Dim path As String = ""
            ' Multi-locale portals get a language parameter even without content localization, so
            ' DNN builds a culture-specific URL such as
            ' "~/default.aspx?tabid=57&language=...&ArticleID=42".
            If isMultiLocaleEnabled Then
                path = "~/default.aspx?tabid=" & tabID & "&language=" & GetCurrentCulture() & "&" & urlQueryString
            Else
                path = "~/default.aspx?tabid=" & tabID & "&" & urlQueryString
            End If

            ' friendlyTab may still be Nothing here when tabID was not found in the cached list.
            url = DotNetNuke.Common.FriendlyUrl(friendlyTab, path, urlTitle & ".aspx")


        End If
        Return url
    End Function


End Class


''' <summary>
''' Per-portal copy of DNN's tab list in the ASP.NET application cache, keyed "DnnTabCaching_" plus
''' the portal id, for example "DnnTabCaching_0".
''' </summary>
Public Class DnnTabCaching
    Private Const CacheVarName As String = "DnnTabCaching"

    Private Shared cacheSynchronize As String = CacheVarName

    ''' <summary>
    ''' Returns the cached list when present; a cached value that fails the ArrayList cast is
    ''' recorded and Nothing is returned. On a miss it loads the portal's tabs from TabController
    ''' and caches them, so later calls reuse that list until the entry expires.
    ''' </summary>
    Public Shared Function GetTabsFromCache(ByVal PortalID As Integer) As ArrayList

        Dim tabcon As New DotNetNuke.Entities.Tabs.TabController
        Dim testTabs As Object = System.Web.HttpContext.Current.Cache(CacheVarName & "_" & PortalID.ToString)
        Dim tabs As ArrayList

        If Not testTabs Is Nothing Then
            Try
                tabs = CType(testTabs, ArrayList)
            Catch ex As Exception
                RecordException(ex)
                tabs = Nothing
            End Try
        Else
            'Cache portal-specific tabs
            tabs = tabcon.GetTabs(PortalID)
            PutTabsInCache(tabs, PortalID)
        End If
        Return tabs
    End Function

    Public Shared Sub PutTabsInCache(ByVal tabs As ArrayList, ByVal PortalID As Integer)
        Dim objCache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache

        Try
            ' Insert replaces any existing entry. Expiry is absolute, at ten times
            ' DefaultSettingCachingTime in minutes, with no sliding expiry. NotRemovable keeps the
            ' entry from being evicted under memory pressure, so tab changes appear only after
            ' expiry or a new PutTabsInCache call.
            objCache.Insert(CacheVarName & "_" & PortalID.ToString, tabs, Nothing, Date.Now.AddMinutes(Common.DefaultSettingCachingTime * 10), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, Nothing)

        Catch ex As Exception
            ' Cache failures are recorded rather than thrown, so the caller still gets the tab
            ' list it passed in.
            Common.RecordException(ex)
        End Try

    End Sub
End Class
