' Builds the article, category and issue lists that a DotNetNuke publishing module displays, by
' combining per-module settings with query-string, session and search parameters. ReadSettings
' copies the module's Settings hashtable into the setting fields; it looks keys up through
' GetSettingKey, which can add a ListTabID suffix. The load methods read those fields, so calling
' them before ReadSettings leaves the field defaults in force. LoadArticles chooses one source in
' turn: a tag ID, then search parameters, then the configured list with its query-string, date,
' left-navigation, export and related-content variations. Results are kept in the protected fields
' oArticles, oCategories and oIssues, which derived controls read directly or through the Articles
' and ArticlesLoaded properties.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Configuration
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports System.Net

Imports RalroRio.DNN.Modules.Publishing.DAL
Imports RalroRio.DNN.Modules.Publishing.BLL

''' <summary>
''' Derives from PortalModuleBase, which supplies Settings, PortalId, ModuleId, TabId, Request and
''' Server to every method below.
''' </summary>
Public Class ArticleLoader
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' In "Region" list mode, LoadCategories parses this literal's text as the category whose
    ''' descendants are listed.
    ''' </summary>
    Protected WithEvents litCategoryID As System.Web.UI.WebControls.Literal

#Region " Private Members Setting Class "

    ''' <summary>
    ''' Setting fields hold the defaults shown until ReadSettings overwrites them. LoadArticles also
    ''' changes several of them on the instance, such as order, use-filters and module list, so
    ''' those changes persist into later calls on the same object.
    ''' </summary>
    Public settingContentTypeList As String = ""
    Protected settingRelatedContentTypeIDsOrdered As String = ""
    ''' <summary>
    ''' Assigned from a setting string by implicit conversion in ReadSettings, so the stored text
    ''' has to convert to Boolean.
    ''' </summary>
    Protected settingFilterByContentTypeOrRalroRioModule As Boolean = False
    Public settingRalroRioModuleList As String = ""
    Protected settingCategoryList As String = ""
    Protected settingRegionList As String = ""
    Protected settingFilterByCategory As Boolean = False
    Protected settingFilterByRegion As Boolean = False
    Protected settingIssueList As String = ""
    Protected settingFilterByIssue As Boolean = False
    Protected settingAuthorList As String = ""
    Protected settingFilterByAuthor As Boolean = False
    Protected settingFilterByFeatured As Boolean = False
    ''' <summary>
    ''' Set from the "IgnoreQueryStringToList" setting. When True, query-string filters, search
    ''' parameters and tag IDs are ignored. A "HeaderTemplate" query-string parameter switches it
    ''' back to False inside the load methods.
    ''' </summary>
    Protected SettingIgnoreQueryStringToList As Boolean = False

    ''' <summary>
    ''' Kept as text rather than Boolean: "true" or "false" feed GetArticlesWithFilters, and any
    ''' other value, such as "related", sends LoadArticles to the related-content branch.
    ''' </summary>
    Protected settingUseFilters As String = "true"
    Protected settingArticleList As String = ""

    ''' <summary>
    ''' Selects ordering overrides in LoadArticles ("AverageRating", "MostRead", "MostCommented",
    ''' "MostEmailed", "MostRecommended"); other values keep the configured order.
    ''' </summary>
    Protected settingListType As String = "SpecificArticles"
    Protected settingOrderBy As String = "TITLE"
    Protected settingOrderDirection As String = "DESC"
    ''' <summary>
    ''' A value of -1 turns paging off in LoadArticles.
    ''' </summary>
    Protected settingArticlesPerPage As Integer = 10
    ''' <summary>
    ''' Upper bound on how many articles LoadArticles keeps after loading; -1 means no limit.
    ''' </summary>
    Protected settingTotalNumberOfArticles As Integer = 10
    Protected settingEnablePaging As Boolean = True
    Protected settingThumbnailWidth As Integer = 150

    Protected settingReadFullArticleLink As Boolean = False
    Protected settingReadFullArticleLinkText As String = ""
    Protected settingInternalLink As Boolean = False
    Protected settingInternalLinkUrl As String = ""
    Protected settingInternalLinkText As String = ""
    Protected settingRSSLink As String = ""
    Protected settingHideRSS As Boolean = False
    ''' <summary>
    ''' Tab and module IDs default to -1, which stands for "not configured" here and in the TryParse
    ''' fallbacks below.
    ''' </summary>
    Protected settingTagLinkTabID As Integer = -1

    ''' <summary>
    ''' Stored as the text "True" or "False" produced by Boolean.ToString in ReadSettings.
    ''' </summary>
    Protected settingResizeImages As String = "False"
    Protected settingCropImages As Boolean = False
    Protected settingImageHeight As Short = 50
    Protected settingImageWidth As Short = 50
    Protected settingScrollableWidth As Integer = 750
    Protected settingScrollableHeight As Integer = 600
    Protected settingScrollableItemWidth As Integer = 250
    Protected settingScrollableItemHeight As Integer = 150
    Protected settingStartPosition As Integer = 1

    Protected settingPagingType As String = Common.PagingControl.PagingType.Postback.ToString
    Protected settingPagingTheme As String = ""

    Protected settingVideoPlayerTabID As Integer = -1
    Protected settingVideoPlayerModuleID As Integer = -1

    Protected settingGalleryDetailTabID As Integer = -1

#End Region

#Region " Private Variables "
    ''' <summary>
    ''' Detail-page values from ReadSettings: the module's own template and tab, and the portal-wide
    ''' default tab from global settings.
    ''' </summary>
    Protected ListModuleDetailTemplate As String = ""
    Protected ListModuleDetailLocation As Integer = 0
    Protected GlobalArticleDetailsLocation As Integer = 0
    ''' <summary>
    ''' Public fallbacks that a host control can set. LoadArticles uses them only when the matching
    ''' query-string value is absent or not positive.
    ''' </summary>
    Public QueryString_CategoryID As Integer = 0
    Public QueryString_AuthorID As Integer = 0
    Public QueryString_DateID As String = ""
    Public QueryString_ContentTypeID As Integer = 0

    ''' <summary>
    ''' -1 means setting keys are used without a suffix; see GetSettingKey.
    ''' </summary>
    Private _listTabid As Integer = -1
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Fills oCategories according to the "ListContent" setting. Only "Category" and "Region" load
    ''' anything; other values leave oCategories unchanged. Returns False on every path.
    ''' </summary>
    Public Function LoadCategories() As Boolean

        Dim ErrorLoading As Boolean = False

        Dim localCategories As New List(Of InfoCategory)
        Dim FilterCategoryID As Integer = -1
        Dim conCategories As New ControllerCategory

        'Check for bypass setting
        If Not HttpContext.Current.Request.QueryString("HeaderTemplate") Is Nothing Then
            ' A HeaderTemplate request re-enables query-string handling. Because this writes the
            ' shared field, it also affects LoadIssues and LoadArticles on the same instance.
            SettingIgnoreQueryStringToList = False
        End If

        If Not HttpContext.Current.Request.QueryString("pfcatid") Is Nothing Then
            ' A non-numeric pfcatid makes TryParse store 0, not -1, so the call below then uses
            ' parent 0.
            Integer.TryParse(HttpContext.Current.Request.QueryString("pfcatid"), FilterCategoryID)
        End If
        If SettingIgnoreQueryStringToList = True Then
            ' With query strings ignored, -1 is passed as the parent ID, the same as when pfcatid
            ' is absent.
            FilterCategoryID = -1
        End If


        If Not Settings(Me.GetSettingKey("ListContent")) Is Nothing Then
            Dim strListType As String = Settings(Me.GetSettingKey("ListContent"))

            If strListType = "Category" Then
                ' Lists the children of the pfcatid category, or of -1 when absent, for the
                ' current culture.
                oCategories = conCategories.GetCategoriesByParentID(Me.PortalId, True, FilterCategoryID, 0, "", "", Common.GetCurrentCulture()) '"" = DisplayInMenu, In this application we must not filter by displayinmenu
            ElseIf strListType = "Region" Then
                Dim intCategoryID As Integer = -1
                If litCategoryID IsNot Nothing Then
                    Dim strLitData As String = litCategoryID.Text
                    ' When the literal's text fails to parse, TryParse sets intCategoryID to 0, so
                    ' the branch at 148 passes 0. The branch at 151 passes -1 because the literal
                    ' is missing.
                    If Integer.TryParse(strLitData, intCategoryID) Then
                        If intCategoryID > 0 Then
                            'Load this category
                            oCategories = conCategories.GetCategories(Me.PortalId, True, 2, Common.GetCurrentCulture())
                            ' Among the categories returned for this ID, the first one whose
                            ' Locale equals the current culture supplies the ID to expand. If none
                            ' matches, the literal's ID is kept.
                            Dim ooCats As List(Of InfoCategory) = (New ControllerCategory).GetAllSiblingCategoriesByCategoryID(Me.PortalId, intCategoryID)
                            Dim locale As String = Common.GetCurrentCulture
                            If Not ooCats Is Nothing Then
                                For Each oc As InfoCategory In ooCats
                                    If locale = oc.Locale Then
                                        intCategoryID = oc.CategoryID
                                        Exit For
                                    End If
                                Next
                            End If
                            Category_PopulateChildren(intCategoryID, localCategories)
                            ' Replaces the full list with only the descendants collected from it;
                            ' the category itself is not included.
                            oCategories = localCategories
                        Else
                            oCategories = conCategories.GetCategoriesByParentID(Me.PortalId, True, intCategoryID, 2, "", "", Common.GetCurrentCulture()) '"" = DisplayInMenu, In this application we must not filter by displayinmenu
                        End If
                    Else
                        oCategories = conCategories.GetCategoriesByParentID(Me.PortalId, True, intCategoryID, 2, "", "", Common.GetCurrentCulture()) '"" = DisplayInMenu, In this application we must not filter by displayinmenu
                    End If
                Else
                    oCategories = conCategories.GetCategoriesByParentID(Me.PortalId, True, intCategoryID, 2, "", "", Common.GetCurrentCulture()) '"" = DisplayInMenu, In this application we must not filter by displayinmenu
                End If

            End If
        End If

        Return ErrorLoading
    End Function
    ''' <summary>
    ''' Fills oIssues with approved issues, dated up to now and limited by
    ''' settingRalroRioModuleList, when "ListContent" is "Issue"; otherwise oIssues is left as it
    ''' is. Returns False on every path.
    ''' </summary>
    Public Function LoadIssues() As Boolean

        Dim ErrorLoading As Boolean = False

        Dim conIssues As New ControllerIssue

        'Check for bypass setting
        If Not HttpContext.Current.Request.QueryString("HeaderTemplate") Is Nothing Then
            SettingIgnoreQueryStringToList = False
        End If


        If Not Settings(Me.GetSettingKey("ListContent")) Is Nothing Then
            Dim strListType As String = Settings(Me.GetSettingKey("ListContent"))
            If strListType = "Issue" Then
                oIssues = conIssues.GetApprovedIssues(Me.PortalId, False, DateTime.Now, Me.settingRalroRioModuleList, Common.GetCurrentCulture())
            End If
        End If

        Return ErrorLoading
    End Function
    ''' <summary>
    ''' Depth-first walk over oCategories that appends each category whose ParentID equals
    ''' CategoryID and then, right after it, that category's own descendants. The parent links are
    ''' expected to form a tree. For example, with 1→2, 1→3 and 2→4, starting from 1 yields 2, 4, 3.
    ''' </summary>
    Public Sub Category_PopulateChildren(ByVal CategoryID As Integer, ByVal oChildsFound As List(Of InfoCategory))

        Dim i As Integer = 0
        Dim iSearch As Integer = 0

        Dim b As InfoCategory
        For iSearch = 0 To oCategories.Count - 1
            b = oCategories(iSearch)
            If b.ParentID = CategoryID Then
                oChildsFound.Add(b)
                Category_PopulateChildren(b.CategoryID, oChildsFound)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Loads oArticles and returns True only in the plain listing path when there is no article
    ''' limit and no category, issue, author or article list. SearchParams receives the query-string
    ''' filter segments in the listing path; the tag and search paths leave it unchanged.
    ''' </summary>
    Public Function LoadArticles(ByVal IsExport As Boolean, ByRef SearchParams As String) As Boolean

        Dim strSearchRegion As String = ""
        Dim strSearchKeywords As String = ""
        Dim strSearchCategory As String = ""
        Dim strSearchContentType As String = ""
        Dim strSearchRalroRioModule As String = ""
        Dim strSearchIssue As String = ""
        Dim strSearchAuthor As String = ""
        Dim strSearchDateType As String = ""
        ' Search dates start at the widest SQL range, so a missing or unparseable begin or end
        ' date leaves that side open.
        Dim sbDateTime As DateTime = Common.GetMinSqlDateTime()
        Dim seDateTime As DateTime = Common.GetMaxSqlDateTime()
        Dim isSearch As Boolean = False
        Dim SearchModuleID As Integer = -1

        'Get Search Params QueryString
        If Not HttpContext.Current.Request.QueryString("sKeywords") Is Nothing Then
            ' Trailing slashes that friendly URLs leave on the value are trimmed before
            ' URL-decoding. Every search parameter below is handled the same way, and any one of
            ' them present marks the request as a search.
            strSearchKeywords = Server.UrlDecode(HttpContext.Current.Request.QueryString("sKeywords").ToString().TrimEnd("/"))
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sCategory") Is Nothing Then
            strSearchCategory = Server.UrlDecode(HttpContext.Current.Request.QueryString("sCategory").ToString().TrimEnd("/"))
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sRegion") Is Nothing Then
            ' Region IDs join the category list. When sCategory is absent, ",5,6" becomes "5,6"
            ' after TrimStart.
            strSearchCategory &= "," & Server.UrlDecode(HttpContext.Current.Request.QueryString("sRegion").ToString().TrimEnd("/"))
            isSearch = True
            strSearchCategory = strSearchCategory.TrimStart(",")
        End If
        If Not HttpContext.Current.Request.QueryString("sContentType") Is Nothing Then
            strSearchContentType = Server.UrlDecode(HttpContext.Current.Request.QueryString("sContentType").ToString().TrimEnd("/"))
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sRalroRioModule") Is Nothing Then
            strSearchRalroRioModule = Server.UrlDecode(HttpContext.Current.Request.QueryString("sRalroRioModule").ToString().TrimEnd("/"))
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sIssue") Is Nothing Then
            strSearchIssue = Server.UrlDecode(HttpContext.Current.Request.QueryString("sIssue").ToString().TrimEnd("/"))
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sAuthor") Is Nothing Then
            strSearchAuthor = Server.UrlDecode(HttpContext.Current.Request.QueryString("sAuthor").ToString().TrimEnd("/"))
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sDateType") Is Nothing Then
            strSearchDateType = Server.UrlDecode(HttpContext.Current.Request.QueryString("sDateType").ToString().TrimEnd("/"))
            isSearch = True
        End If
        If String.IsNullOrEmpty(strSearchDateType) Then
            strSearchDateType = ""
        End If
        If Not HttpContext.Current.Request.QueryString("sBeginDate") Is Nothing Then
            ' Dates are read with the current thread culture; text that does not parse is ignored.
            Dim dtBegin As DateTime
            If Date.TryParse(Server.UrlDecode(HttpContext.Current.Request.QueryString("sBeginDate").ToString()), dtBegin) Then sbDateTime = dtBegin
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sEndDate") Is Nothing Then
            Dim dtEnd As DateTime
            If Date.TryParse(Server.UrlDecode(HttpContext.Current.Request.QueryString("sEndDate").ToString()), dtEnd) Then seDateTime = dtEnd
            isSearch = True
        End If
        If Not HttpContext.Current.Request.QueryString("sSMID") Is Nothing Then
            Dim nSMID As Integer
            ' sSMID names the search module whose settings control tracking and tuning. A
            ' non-numeric value leaves SearchModuleID at -1.
            If Integer.TryParse(Server.UrlDecode(HttpContext.Current.Request.QueryString("sSMID").ToString()), nSMID) Then SearchModuleID = nSMID
            isSearch = True
        End If
        ' An ignoring module never runs a search, even when search parameters are present.
        If SettingIgnoreQueryStringToList = True Then isSearch = False


        Dim objModules As New DotNetNuke.Entities.Modules.ModuleController
        ' Reads the search module's settings. Only a positive ID with no stored settings gets the
        ' PublishSearch defaults filled into the table.
        Dim objSettings As Hashtable = objModules.GetModuleSettings(SearchModuleID)
        If objSettings.Count = 0 AndAlso SearchModuleID > 0 Then
            'We have no settings yet this is the original search results module
            'We need ot ridirect this and rewite this URL
            Call Common.GetDefaultModuleSettings(objSettings, SearchModuleID, Me.PortalId, Me.TabId, Common.RalroRioModuleTypes.PublishSearch)
        End If

        Dim SearchTracking As Boolean = True
        Dim SearchDetailIncludeSubTitle As Boolean = False
        Dim SearchDetailIncludeDescription As Boolean = False
        Dim SearchDetailIncludeTextEditor As Boolean = False
        ' Boolean.Parse accepts only "True" or "False", ignoring case and surrounding spaces. Any
        ' other text throws, and the catch restores the default shown in the declaration. The same
        ' pattern applies to the three tuning flags below.
        If Not objSettings("SearchTracking") Is Nothing Then
            Try
                SearchTracking = Boolean.Parse(objSettings("SearchTracking").ToString())
            Catch ex As Exception
                SearchTracking = True
            End Try
        End If
        If Not objSettings("SearchResultsTuningSearchSubtitle") Is Nothing Then
            Try
                SearchDetailIncludeSubTitle = Boolean.Parse(objSettings("SearchResultsTuningSearchSubtitle").ToString())
            Catch ex As Exception
                SearchDetailIncludeSubTitle = False
            End Try
        End If
        If Not objSettings("SearchResultsTuningSearchDescription") Is Nothing Then
            Try
                SearchDetailIncludeDescription = Boolean.Parse(objSettings("SearchResultsTuningSearchDescription").ToString())
            Catch ex As Exception
                SearchDetailIncludeDescription = False
            End Try
        End If
        If Not objSettings("SearchResultsTuningSearchDetail") Is Nothing Then
            Try
                SearchDetailIncludeTextEditor = Boolean.Parse(objSettings("SearchResultsTuningSearchDetail").ToString())
            Catch ex As Exception
                SearchDetailIncludeTextEditor = False
            End Try
        End If

        Dim SubmitPopup As Boolean = False

        Dim conArticles As New ControllerArticle
        Dim iTagQueryStringID As Integer
        ' A numeric pftagid outranks search parameters and listing settings. AndAlso ensures the
        ' value is parsed only when present and that the ignore setting is checked last.
        If Not HttpContext.Current.Request.QueryString("pftagid") Is Nothing AndAlso Integer.TryParse(HttpContext.Current.Request.QueryString("pftagid").ToString(), iTagQueryStringID) AndAlso SettingIgnoreQueryStringToList = False Then
            'We have a TagQueryString
            Dim conArticleTag As New ControllerArticleTag
            Dim oArticleTags As List(Of InfoArticleTag) = conArticleTag.GetArticleIDsByTagID(iTagQueryStringID)
            Dim ArticleIDs As String = ""
            For Each oArticleTag As InfoArticleTag In oArticleTags
                ' Builds a comma list of the tagged article IDs, e.g. 12 and 15 give "12,15," and
                ' then "12,15" after TrimEnd.
                ArticleIDs &= oArticleTag.ArticleID.ToString & ","
            Next
            ArticleIDs = ArticleIDs.TrimEnd(",")
            ' Tag results always use publish date, newest first, rather than the module's order
            ' settings.
            oArticles = conArticles.GetArticlesWithFilters(False, Me.PortalId, Common.ListSettingsOrderBy.PublishDate.ToString, "DESC", "", "", "", False, ArticleIDs, True, True, False, -1, False, "", "", 1, Common.GetCurrentCulture())
        ElseIf isSearch = True Then 'Search
            ' Search results are likewise fixed to publish date descending. The three tuning flags
            ' decide whether subtitle, description and body text are searched.
            oArticles = conArticles.GetArticlesSearch(Me.PortalId, strSearchKeywords, strSearchAuthor, "", strSearchCategory, strSearchRegion, strSearchContentType, "", strSearchIssue, "", False, True, True, False, False, strSearchDateType, sbDateTime, seDateTime, Common.ListSettingsOrderBy.PublishDate.ToString, "DESC", True, True, SearchDetailIncludeSubTitle, SearchDetailIncludeDescription, SearchDetailIncludeTextEditor, -1, strSearchRalroRioModule, Common.GetCurrentCulture())

            ' Writes one tracking row per search request with the keyword, category list, caller
            ' IP and result count. oArticles.Count requires GetArticlesSearch to return a list.
            If SearchTracking = True Then
                'Log this search
                Dim conSearchResults As New ControllerSearchResultsTracking
                Dim oSearchResults As New InfoSearchResultsTracking
                oSearchResults.CategoryIDs = strSearchCategory
                oSearchResults.IPAddress = getClientIPAddress()
                oSearchResults.Keyword = strSearchKeywords
                oSearchResults.ModuleID = Me.ModuleId
                oSearchResults.PortalID = Me.PortalId
                oSearchResults.ResultsCount = oArticles.Count
                conSearchResults.AddTrackingRecord(oSearchResults)
            End If

        Else

            'Check for bypass setting
            If Not HttpContext.Current.Request.QueryString("HeaderTemplate") Is Nothing Then
                SettingIgnoreQueryStringToList = False
            End If

            'If SettingArticlesPerPage = -1 then paging is disabled
            If settingArticlesPerPage = -1 Then settingEnablePaging = False

            Dim conArticle As New ControllerArticle

            'FilterCategory
            'FilterAuthor
            Dim FilterCategoryID As Integer = 0
            ' 0 means "no filter" for these IDs; query-string values parsed below override 0.
            Dim FilterAuthorID As Integer = 0

            Dim sDateFilter As String = ""
            Dim sDateFilterYear As String = ""
            Dim sDateFilterMonth As String = ""

            Dim bDateFilter As Boolean = False

            Dim strCategoryID As String = ""
            Dim strAuthorID As String = ""

            Dim sCategoryListSetting As String = ""
            Dim sAuthorListSetting As String = ""

            'FilterCategory
            'FilterAuthor
            If Not HttpContext.Current.Request.QueryString("pfcatid") Is Nothing Then
                Integer.TryParse(HttpContext.Current.Request.QueryString("pfcatid"), FilterCategoryID)
            End If
            If Not HttpContext.Current.Request.QueryString("pfauthid") Is Nothing Then
                Integer.TryParse(HttpContext.Current.Request.QueryString("pfauthid"), FilterAuthorID)
            End If
            '(If an author or category is going to be used as a filter we must assume that this is a search module regardless of the general setting)

            'pfcontentype


            Dim sContentTypeIDsForQuery As String = ""
            Dim FilterContentTypeID As Integer = 0
            If Not HttpContext.Current.Request.QueryString("pfcontenttypeid") Is Nothing Then
                Integer.TryParse(HttpContext.Current.Request.QueryString("pfcontenttypeid"), FilterContentTypeID)
            End If

            sCategoryListSetting = Me.settingCategoryList
            sAuthorListSetting = Me.settingAuthorList
            sContentTypeIDsForQuery = Me.settingContentTypeList

            ' The public QueryString_* fields stand in only when the query string gave nothing
            ' positive. The ignore setting then clears all three.
            If FilterCategoryID = 0 Then FilterCategoryID = Me.QueryString_CategoryID
            If FilterAuthorID = 0 Then FilterAuthorID = Me.QueryString_AuthorID
            If FilterContentTypeID = 0 Then FilterContentTypeID = Me.QueryString_ContentTypeID
            'If this module is mapped for search items programatically then do not use the query string
            If SettingIgnoreQueryStringToList = True Then
                FilterAuthorID = 0
                FilterCategoryID = 0
                FilterContentTypeID = 0
            End If


            'Apply querystring vars
            If Not SettingIgnoreQueryStringToList = True Then
                ' pfdateid is expected as six characters, four for the year and two for the month.
                ' Values of any other length are kept in sDateFilter for SearchParams but do not
                ' enable date filtering.
                If Not HttpContext.Current.Request.QueryString("pfdateid") Is Nothing Then
                    sDateFilter = HttpContext.Current.Request.QueryString("pfdateid")
                    If sDateFilter.Length = 6 Then
                        sDateFilterYear = sDateFilter.Substring(0, 4)
                        sDateFilterMonth = sDateFilter.Substring(4, 2)
                        ' Drops a leading zero from the month, so "09" becomes "9".
                        If sDateFilterMonth(0) = "0" Then sDateFilterMonth = sDateFilterMonth.Remove(0, 1)
                        bDateFilter = True
                    End If
                End If

                ' QueryString_DateID is used only when pfdateid did not yield a usable date.
                If bDateFilter = False Then
                    If Not QueryString_DateID = "" Then
                        sDateFilter = QueryString_DateID
                        If QueryString_DateID.Length = 6 Then
                            sDateFilterYear = QueryString_DateID.Substring(0, 4)
                            sDateFilterMonth = QueryString_DateID.Substring(4, 2)
                            If sDateFilterMonth(0) = "0" Then sDateFilterMonth = sDateFilterMonth.Remove(0, 1)
                            bDateFilter = True
                        End If
                    End If
                End If
            End If

            ' A positive category filter replaces the configured category list and forces
            ' filtering on. The same rule follows for author and content type.
            If FilterCategoryID <= 0 Then
                'No cat
                strCategoryID = ""
                sCategoryListSetting = Me.settingCategoryList
            Else
                strCategoryID = FilterCategoryID.ToString
                sCategoryListSetting = FilterCategoryID.ToString
                settingUseFilters = "true"
            End If


            If FilterAuthorID <= 0 Then
                'No author
                strAuthorID = ""
                sAuthorListSetting = Me.settingAuthorList
            Else
                strAuthorID = FilterAuthorID.ToString
                sAuthorListSetting = FilterAuthorID.ToString
                settingUseFilters = "true"
            End If

            If FilterContentTypeID <= 0 Then
                sContentTypeIDsForQuery = Me.settingContentTypeList
            Else
                sContentTypeIDsForQuery = FilterContentTypeID.ToString
                settingUseFilters = "true"
            End If

            ' Configured regions are added to the category list only when no category filter came
            ' in, e.g. categories "3" and regions "7,8" give "3,7,8".
            If FilterCategoryID <= 0 Then
                If Me.settingRegionList.Length > 0 Then
                    If sCategoryListSetting.Length > 0 Then
                        sCategoryListSetting &= "," & Me.settingRegionList
                    Else
                        sCategoryListSetting = Me.settingRegionList
                    End If
                End If
            End If

            ' Ranking list types replace the configured order with a descending metric and force
            ' filtering on. They overwrite the instance fields, so later calls keep the changed
            ' order.
            If settingListType = "AverageRating" Then
                settingOrderBy = Common.ListSettingsOrderBy.AverageRating.ToString
                settingOrderDirection = "DESC"
                settingUseFilters = "true"
            End If

            If settingListType = "MostRead" Then
                settingOrderBy = Common.ListSettingsOrderBy.MostViewed.ToString
                settingOrderDirection = "DESC"
                settingUseFilters = "true"
            End If

            If settingListType = "MostCommented" Then
                settingOrderBy = Common.ListSettingsOrderBy.MostCommented.ToString
                settingOrderDirection = "DESC"
                settingUseFilters = "true"
            End If


            If settingListType = "MostEmailed" Then
                settingOrderBy = Common.ListSettingsOrderBy.MostEmailed.ToString
                settingOrderDirection = "DESC"
                settingUseFilters = "true"
            End If

            If settingListType = "MostRecommended" Then
                settingOrderBy = Common.ListSettingsOrderBy.MostRecommended.ToString
                settingOrderDirection = "DESC"
                settingUseFilters = "true"
            End If


            'LeftNavigation module for this module
            If Not SettingIgnoreQueryStringToList = True Then
                ' lnmoduleid points at a left-navigation module whose selections sit in session
                ' under "LeftNavigation_" plus that ID plus a suffix. Each session value is
                ' consulted only if the previous one exists and no query-string filter of that
                ' kind was given.
                If Not HttpContext.Current.Request.QueryString("lnmoduleid") Is Nothing Then
                    Dim sModuleId As String = HttpContext.Current.Request.QueryString("lnmoduleid")
                    If Not HttpContext.Current.Session("LeftNavigation_" & sModuleId & "ContentTypeSetting") Is Nothing Then
                        If FilterContentTypeID <= 0 Then
                            sContentTypeIDsForQuery = HttpContext.Current.Session("LeftNavigation_" & sModuleId & "ContentTypeSetting")
                            ' Overwrites the module-list field itself, not a local copy, so the
                            ' change outlives this call.
                            settingRalroRioModuleList = HttpContext.Current.Session("LeftNavigation_" & sModuleId & "RalroRioModuleSetting")

                            If Not HttpContext.Current.Session("LeftNavigation_" & sModuleId & "CategorySetting") Is Nothing Then
                                If FilterCategoryID <= 0 Then
                                    sCategoryListSetting = HttpContext.Current.Session("LeftNavigation_" & sModuleId & "CategorySetting")
                                    If Not HttpContext.Current.Session("LeftNavigation_" & sModuleId & "PeopleSetting") Is Nothing Then
                                        If FilterAuthorID <= 0 Then
                                            sAuthorListSetting = HttpContext.Current.Session("LeftNavigation_" & sModuleId & "PeopleSetting")
                                        End If
                                    End If

                                End If
                            End If

                        End If
                    End If
                End If
            End If
            Dim intSaveNumberOfArticles As Integer
            ' For slide shows, the limit is lifted while loading so that articles without images
            ' can be dropped before the count is cut. The saved value is restored afterwards.
            If IsSlideShow = True Then
                intSaveNumberOfArticles = Me.settingTotalNumberOfArticles
                Me.settingTotalNumberOfArticles = -1
            End If

            ' A list already assigned, through the Articles property or an earlier call, skips
            ' every query below and only goes through the image filter and trimming.
            If oArticles Is Nothing Then
                ' intMonthFilter, intYearFilter, strCategoryIDs and strContentTypeIDs are
                ' protected fields that nothing in this class assigns, so these two branches run
                ' only when a derived class sets month and year.
                If intMonthFilter.HasValue = True And intYearFilter.HasValue = True And Not String.IsNullOrEmpty(strCategoryIDs) Then
                    oArticles = conArticle.GetArticlesWithCatDateFilters(False, Me.PortalId, Me.settingOrderBy, Me.settingOrderDirection, strCategoryIDs, intYearFilter, intMonthFilter, True, True, Me.settingFilterByFeatured, Me.settingTotalNumberOfArticles, False, strContentTypeIDs, "", 0, Common.GetCurrentCulture())
                ElseIf intMonthFilter.HasValue = True And intYearFilter.HasValue = True Then
                    oArticles = conArticle.GetArticlesWithContentTypeDateFilters(False, Me.PortalId, Me.settingOrderBy, Me.settingOrderDirection, intYearFilter, intMonthFilter, True, True, Me.settingFilterByFeatured, Me.settingTotalNumberOfArticles, False, strContentTypeIDs, "", 0, Common.GetCurrentCulture())
                ElseIf IsExport Then
                    ' Export uses the fixed culture "en-US" instead of the current culture and
                    ' ignores content-type and module lists.
                    oArticles = conArticle.GetArticlesWithFiltersEXPORT(Me.PortalId, sCategoryListSetting, Me.settingIssueList, sAuthorListSetting, Me.settingArticleList, False, False, False, Me.settingFilterByFeatured, Me.settingOrderBy, Me.settingOrderDirection, Me.settingTotalNumberOfArticles, True, "", "", Me.settingStartPosition, "en-US")
                ElseIf bDateFilter = True Then
                    'If not specific left navigation request
                    If Not HttpContext.Current.Request.QueryString("lnmoduleid") Is Nothing Then
                        Dim sModuleId As String = HttpContext.Current.Request.QueryString("lnmoduleid")
                        ' For date filtering reached from left navigation, the navigation's
                        ' date-specific category and people selections replace the lists built
                        ' above.
                        If Not HttpContext.Current.Session("LeftNavigation_" & sModuleId & "DateCategorySetting") Is Nothing Then
                            sCategoryListSetting = HttpContext.Current.Session("LeftNavigation_" & sModuleId & "DateCategorySetting")
                        End If

                        If Not HttpContext.Current.Session("LeftNavigation_" & sModuleId & "DatePeopleSetting") Is Nothing Then
                            sAuthorListSetting = HttpContext.Current.Session("LeftNavigation_" & sModuleId & "DatePeopleSetting")
                        End If
                    End If
                    oArticles = conArticle.GetArticlesWithDateFilters(False, Me.PortalId, Me.settingOrderBy, Me.settingOrderDirection, sDateFilterYear, sDateFilterMonth, True, True, Me.settingFilterByFeatured, Me.settingTotalNumberOfArticles, False, Me.settingRalroRioModuleList, sContentTypeIDsForQuery, sCategoryListSetting, sAuthorListSetting, Common.GetCurrentCulture())
                Else
                    Dim iTotalArticlesToList As Integer = Me.settingTotalNumberOfArticles
                    If Me.settingFilterByFeatured = True Then
                        ' Featured-only lists fetch without a limit; the trim further down applies
                        ' settingTotalNumberOfArticles afterwards.
                        iTotalArticlesToList = -1
                    End If

                    Dim bUseFilters As Boolean = True
                    ' "true" and "false" parse and go to the filtered query. Any other text, such
                    ' as "related", fails to parse and takes the related-content path.
                    If Boolean.TryParse(settingUseFilters, bUseFilters) Then

                        oArticles = conArticle.GetArticlesWithFilters(False, Me.PortalId, Me.settingOrderBy, Me.settingOrderDirection, sCategoryListSetting, Me.settingIssueList, sAuthorListSetting, bUseFilters, Me.settingArticleList, True, True, Me.settingFilterByFeatured, iTotalArticlesToList, False, sContentTypeIDsForQuery, settingRalroRioModuleList, Me.settingStartPosition, Common.GetCurrentCulture())

                    Else
                        'We should come here if settingUserFilters = "related"

                        Dim nArticleID As Integer = -1
                        ' Request.Params searches the query string, form, cookies and server
                        ' variables for ArticleID. A missing or non-numeric value leaves oArticles
                        ' Nothing, which becomes an empty list below.
                        If Integer.TryParse(Request.Params("ArticleID"), nArticleID) Then
                            Dim oArticle As InfoArticle = (New ControllerArticle).GetArticle(nArticleID, False, PortalId)
                            If Not oArticle Is Nothing Then
                                Dim sRalroRioModuleIDsResults As String = ""
                                Dim sContentTypeIDsResults As String = ""
                                Dim bConvert As New BusinessRalroRioModule
                                ' Splits the ordered related-content setting into module IDs and
                                ' content-type IDs through ByRef outputs.
                                bConvert.SplitRalroRioModuelIDsAndContentTypeIDsFromString(Me.settingRelatedContentTypeIDsOrdered, sRalroRioModuleIDsResults, sContentTypeIDsResults)

                                Dim bussRelatedContents As New BusinessRelatedContent
                                oArticles = bussRelatedContents.GetRelatedContent(oArticle, Me.PortalId, sRalroRioModuleIDsResults, sContentTypeIDsResults)

                            End If
                        End If

                    End If
                End If
            End If

            If oArticles Is Nothing Then
                oArticles = New List(Of InfoArticle)
            End If
            If Me.IsSlideShow = True And oArticles.Count > 0 Then
                Dim ooArticles As New List(Of InfoArticle)
                Dim oTempArticle As InfoArticle
                For Each oTempArticle In oArticles
                    ' Keeps only articles whose ImageFile is non-blank after trimming, and expects
                    ' ImageFile itself to be non-null.
                    If Not String.IsNullOrEmpty(oTempArticle.ImageFile.Trim()) Then
                        ooArticles.Add(oTempArticle)
                    End If
                Next
                oArticles = ooArticles
            End If
            If Me.IsSlideShow = True Then
                Me.settingTotalNumberOfArticles = intSaveNumberOfArticles
            End If
            If Me.settingTotalNumberOfArticles >= 0 Then
                If oArticles.Count > Me.settingTotalNumberOfArticles Then
                    ' Cuts the list to the limit, e.g. 14 articles with a limit of 10 call
                    ' RemoveRange(10, 4) and keep the first 10. A limit of -1 skips this step.
                    oArticles.RemoveRange(Me.settingTotalNumberOfArticles, oArticles.Count - Me.settingTotalNumberOfArticles)
                End If
            End If

            ' Segments are appended back to back with no separator, e.g. category 8 alone gives
            ' "pfcatid/8".
            SearchParams = ""
            If FilterAuthorID > 0 Then
                SearchParams &= "pfauthid/" & FilterAuthorID.ToString
            End If
            If FilterCategoryID > 0 Then
                SearchParams &= "pfcatid/" & FilterCategoryID.ToString
            End If
            If sDateFilter.Trim <> "" Then
                SearchParams &= "pfdateid/" & sDateFilter.Trim
            End If

            ' True only when the list is unlimited and every selection list is empty.
            SubmitPopup = (Me.settingTotalNumberOfArticles = -1 And sCategoryListSetting.Length = 0 And Me.settingIssueList.Length = 0 And sAuthorListSetting.Length = 0 And Me.settingArticleList.Length = 0)
        End If

        Return SubmitPopup
    End Function
    ''' <summary>
    ''' Copies module settings into the fields, each looked up through GetSettingKey. Absent keys
    ''' keep the current field value unless a branch below sets one.
    ''' </summary>
    Public Sub ReadSettings()

        'Get System Settings
        Dim conGlobal As New ControllerGlobalSettings

        If Not Settings(Me.GetSettingKey("OnlyFeaturedArticles")) Is Nothing Then
            Dim featuredSetting As String = "0"

            featuredSetting = Settings(Me.GetSettingKey("OnlyFeaturedArticles")).ToString.Trim()

            ' Only the exact trimmed text "1" counts as enabled here and for
            ' IgnoreQueryStringToList; anything else counts as disabled.
            If featuredSetting = "1" Then
                settingFilterByFeatured = True
            Else
                settingFilterByFeatured = False
            End If
        Else
            settingFilterByFeatured = False
        End If

        If Not Settings(Me.GetSettingKey("IgnoreQueryStringToList")) Is Nothing Then
            Dim featuredSetting As String = "0"
            featuredSetting = Settings(Me.GetSettingKey("IgnoreQueryStringToList")).ToString.Trim()

            If featuredSetting = "1" Then
                SettingIgnoreQueryStringToList = True
            Else
                SettingIgnoreQueryStringToList = False
            End If
        Else
            SettingIgnoreQueryStringToList = False
        End If

        'DetailsTemplate
        If Not Settings(Me.GetSettingKey("DetailsTemplate")) Is Nothing Then
            ListModuleDetailTemplate = Settings(Me.GetSettingKey("DetailsTemplate")).ToString.Trim()
        End If

        If Not Settings(Me.GetSettingKey("DetailTabID")) Is Nothing Then
            Dim nDetailTabID As Integer = 0
            Integer.TryParse(Settings(Me.GetSettingKey("DetailTabID")).ToString, nDetailTabID)
            ' Only a positive tab ID replaces ListModuleDetailLocation. The global default detail
            ' page below is parsed separately, and text that does not parse leaves 0.
            If nDetailTabID > 0 Then ListModuleDetailLocation = nDetailTabID
        End If

        Integer.TryParse(conGlobal.GetGlobalSettingLogical(Me.PortalId, Common.GlobalSettingsKeys.DefaultArticleDetailPage), GlobalArticleDetailsLocation)


        'FilterByContentType produces a multiselect dropdownlist
        If Not Settings(Me.GetSettingKey("FilterByContentType")) Is Nothing Then
            ' The setting text is converted implicitly to Boolean, and the ID lists are read only
            ' when it converts to True. The same applies to category, region, issue and author
            ' below.
            Me.settingFilterByContentTypeOrRalroRioModule = Settings(Me.GetSettingKey("FilterByContentType")).ToString()
            If Me.settingFilterByContentTypeOrRalroRioModule Then
                If Not Settings(Me.GetSettingKey("ContentTypeIDs")) Is Nothing Then
                    Dim SettingContentTypeIDsString As String 'all the selected type name
                    SettingContentTypeIDsString = Settings(Me.GetSettingKey("ContentTypeIDs")).ToString() 'those type names are return as a comma seperated string

                    'Remove any leading or trailing space or comma
                    SettingContentTypeIDsString = SettingContentTypeIDsString.Trim(" ", ",")

                    'Run this value through the conversion step
                    Dim oConvert As New BusinessRalroRioModule
                    ' Splits the combined selection into settingContentTypeList and
                    ' settingRalroRioModuleList through ByRef outputs.
                    oConvert.SplitRalroRioModuelIDsAndContentTypeIDsFromString(SettingContentTypeIDsString, Me.settingContentTypeList, Me.settingRalroRioModuleList)
                End If
            End If
        End If
        If Not Settings(Me.GetSettingKey("RelatedContentTypeIDsOrdered")) Is Nothing Then
            Me.settingRelatedContentTypeIDsOrdered = Settings(Me.GetSettingKey("RelatedContentTypeIDsOrdered")).ToString
            Me.settingRelatedContentTypeIDsOrdered = Me.settingRelatedContentTypeIDsOrdered.Trim(" ", ",")
        End If

        If Not Settings(Me.GetSettingKey("FilterByCategory")) Is Nothing Then
            Me.settingFilterByCategory = Settings(Me.GetSettingKey("FilterByCategory")).ToString()
            If Me.settingFilterByCategory Then
                If Not Settings(Me.GetSettingKey("CategoryIDs")) Is Nothing Then
                    Me.settingCategoryList = Settings(Me.GetSettingKey("CategoryIDs")).ToString()
                End If
            End If
        End If

        If Not Settings(Me.GetSettingKey("FilterByRegion")) Is Nothing Then
            Me.settingFilterByRegion = Settings(Me.GetSettingKey("FilterByRegion")).ToString()
            If Me.settingFilterByRegion Then
                If Not Settings(Me.GetSettingKey("RegionIDs")) Is Nothing Then
                    Me.settingRegionList = Settings(Me.GetSettingKey("RegionIDs")).ToString()
                End If
            End If
        End If

        If Not Settings(Me.GetSettingKey("ListType")) Is Nothing Then
            Me.settingListType = Settings(Me.GetSettingKey("ListType")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("FilterByIssue")) Is Nothing Then
            Me.settingFilterByIssue = Settings(Me.GetSettingKey("FilterByIssue")).ToString()
            If Me.settingFilterByIssue Then
                If Not Settings(Me.GetSettingKey("IssueIDs")) Is Nothing Then
                    Me.settingIssueList = Settings(Me.GetSettingKey("IssueIDs")).ToString()
                    ' The token "CurrentIssue" is replaced with the ID of the first approved issue
                    ' returned. With no issues returned, the token stays in the list.
                    If Me.settingIssueList.Contains("CurrentIssue") Then
                        Dim oIssues As List(Of InfoIssue) = (New ControllerIssue).GetApprovedIssues(Me.PortalId, True, DateTime.Now, "", Common.GetCurrentCulture())
                        If oIssues.Count > 0 Then
                            Dim CurrentIssue As InfoIssue = oIssues(0)
                            Me.settingIssueList = Me.settingIssueList.Replace("CurrentIssue", CurrentIssue.IssueID)
                        End If
                    End If
                End If
            End If
        End If

        If Not Settings(Me.GetSettingKey("FilterByAuthor")) Is Nothing Then
            Me.settingFilterByAuthor = Settings(Me.GetSettingKey("FilterByAuthor")).ToString()
            If Me.settingFilterByAuthor Then
                If Not Settings(Me.GetSettingKey("AuthorIDs")) Is Nothing Then
                    Me.settingAuthorList = Settings(Me.GetSettingKey("AuthorIDs")).ToString()
                End If
            End If
        End If

        If Not Settings(Me.GetSettingKey("ArticlesPerPage")) Is Nothing Then
            ' CInt and CBool throw on values they cannot convert; only TotalArticlesToList and the
            ' TryParse settings below tolerate bad text.
            Me.settingArticlesPerPage = CInt(Settings(Me.GetSettingKey("ArticlesPerPage")).ToString())
        End If

        If Not Settings(Me.GetSettingKey("EnablePaging")) Is Nothing Then
            Me.settingEnablePaging = CBool(Settings(Me.GetSettingKey("EnablePaging")).ToString())
        End If

        If Not Settings(Me.GetSettingKey("ThumbnailWidth")) Is Nothing Then
            Me.settingThumbnailWidth = CInt(Settings(Me.GetSettingKey("ThumbnailWidth")).ToString())
        End If

        If Not Settings(Me.GetSettingKey("TotalArticlesToList")) Is Nothing Then

            Dim intTotalArticles As Integer
            ' A value that fails to parse leaves the previous limit, because TryParse writes to a
            ' local here.
            If Integer.TryParse(Settings(Me.GetSettingKey("TotalArticlesToList")).ToString(), intTotalArticles) Then
                Me.settingTotalNumberOfArticles = intTotalArticles
            End If
        End If

        If Not Settings(Me.GetSettingKey("StartPosition")) Is Nothing Then
            ' TryParse stores 0 in the field on failure, so the field is reset to 1. The tab and
            ' module IDs further down are reset to -1 for the same reason.
            If Not Integer.TryParse(Settings(Me.GetSettingKey("StartPosition")).ToString(), Me.settingStartPosition) Then ' Fallback option
                Me.settingStartPosition = 1
            End If
        End If

        If Not Settings(Me.GetSettingKey("UseFilters")) Is Nothing Then
            ' Lower-cased so that LoadArticles can compare it with "true" and parse it.
            settingUseFilters = Settings(Me.GetSettingKey("UseFilters")).ToString().ToLower() 'Make this lowercase to convert smoothly with TryParse later on
        End If


        If Not Settings(Me.GetSettingKey("ArticleIDs")) Is Nothing Then
            Me.settingArticleList = Settings(Me.GetSettingKey("ArticleIDs")).ToString()
        End If


        If Not Settings(Me.GetSettingKey("OrderBy")) Is Nothing Then
            Me.settingOrderBy = Settings(Me.GetSettingKey("OrderBy")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("OrderDirection")) Is Nothing Then
            Me.settingOrderDirection = Settings(Me.GetSettingKey("OrderDirection")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("EnableReadFullArticleLink")) Is Nothing Then
            Me.settingReadFullArticleLink = CBool(Settings(Me.GetSettingKey("EnableReadFullArticleLink")).ToString())
        End If
        If Not Settings(Me.GetSettingKey("ReadFullArticleText")) Is Nothing Then
            Me.settingReadFullArticleLinkText = Settings(Me.GetSettingKey("ReadFullArticleText")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("InternalLink")) Is Nothing Then
            Me.settingInternalLink = CBool(Settings(Me.GetSettingKey("InternalLink")).ToString())
        End If
        If Not Settings(Me.GetSettingKey("InternalLinkUrl")) Is Nothing Then
            Me.settingInternalLinkUrl = Settings(Me.GetSettingKey("InternalLinkUrl")).ToString()
        End If
        If Not Settings(Me.GetSettingKey("InternalLinkText")) Is Nothing Then
            Me.settingInternalLinkText = Settings(Me.GetSettingKey("InternalLinkText")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("RSSTabID")) Is Nothing Then
            Me.settingRSSLink = Settings(Me.GetSettingKey("RSSTabID")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("TagLinkTabID")) Is Nothing Then
            Me.settingTagLinkTabID = Integer.Parse(Settings(Me.GetSettingKey("TagLinkTabID")).ToString())
        End If

        If Not Settings(Me.GetSettingKey("HideRss")) Is Nothing Then
            Me.settingHideRSS = CBool(Settings(Me.GetSettingKey("HideRss")).ToString())
        End If

        Dim bResizeImages As Boolean = False
        If Not Settings(Me.GetSettingKey("ResizeImages")) Is Nothing Then
            ' The module setting wins; otherwise the portal's global thumbnail-resize default is
            ' used. Text that does not parse gives False.
            Boolean.TryParse(Settings(Me.GetSettingKey("ResizeImages")).ToString(), bResizeImages)
        Else
            Boolean.TryParse(conGlobal.GetGlobalSettingLogical(Me.PortalId, Common.GlobalSettingsKeys.DefaultArticleThumbResize), bResizeImages)
        End If
        settingResizeImages = bResizeImages.ToString()
        ' Dimensions and cropping are read only when resizing is on. A non-empty module value is
        ' used; otherwise the global default, and CInt or Boolean.Parse throws on bad text.
        If bResizeImages Then

            If Not Settings(Me.GetSettingKey("ImageWidth")) Is Nothing And Settings(Me.GetSettingKey("ImageWidth")) <> "" Then
                settingImageWidth = CInt(Settings(Me.GetSettingKey("ImageWidth")))
            Else
                settingImageWidth = CInt((New ControllerGlobalSettings).GetGlobalSettingLogical(Me.PortalId, Common.GlobalSettingsKeys.ArticleThumbDefaultWidth))
            End If

            If Not Settings(Me.GetSettingKey("ImageHeight")) Is Nothing And Settings(Me.GetSettingKey("ImageHeight")) <> "" Then
                settingImageHeight = CInt(Settings(Me.GetSettingKey("ImageHeight")))
            Else
                settingImageHeight = CInt((New ControllerGlobalSettings).GetGlobalSettingLogical(Me.PortalId, Common.GlobalSettingsKeys.ArticleThumbDefaultHeight))
            End If

            'Crop Setting
            If Not Settings(Me.GetSettingKey("CropImages")) Is Nothing Then
                settingCropImages = Boolean.Parse(Settings(Me.GetSettingKey("CropImages")).ToString())
            Else
                settingCropImages = Boolean.Parse((New ControllerGlobalSettings).GetGlobalSettingLogical(Me.PortalId, Common.GlobalSettingsKeys.DefaultArticleThumbCrop))
            End If
        End If


        If Not Settings(Me.GetSettingKey("ScrollableSize")) Is Nothing Then
            ' One ScrollableSize value sets both width and height.
            Me.settingScrollableWidth = Integer.Parse(Settings(Me.GetSettingKey("ScrollableSize")).ToString())
            Me.settingScrollableHeight = Integer.Parse(Settings(Me.GetSettingKey("ScrollableSize")).ToString())
        End If
        If Not Settings(Me.GetSettingKey("ScrollableItemWidth")) Is Nothing Then
            Me.settingScrollableItemWidth = Integer.Parse(Settings(Me.GetSettingKey("ScrollableItemWidth")).ToString())
        End If
        If Not Settings(Me.GetSettingKey("ScrollableItemHeight")) Is Nothing Then
            Me.settingScrollableItemHeight = Integer.Parse(Settings(Me.GetSettingKey("ScrollableItemHeight")).ToString())
        End If

        If Not Settings(Me.GetSettingKey("PagingType")) Is Nothing Then
            Me.settingPagingType = Settings(Me.GetSettingKey("PagingType")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("PagingTheme")) Is Nothing Then
            Me.settingPagingTheme = Settings(Me.GetSettingKey("PagingTheme")).ToString()
        End If

        If Not Settings(Me.GetSettingKey("VideoPlayerTabID")) Is Nothing Then
            If Not Integer.TryParse(Settings(Me.GetSettingKey("VideoPlayerTabID")).ToString(), Me.settingVideoPlayerTabID) Then
                Me.settingVideoPlayerTabID = -1
            End If
        End If

        If Not Settings(Me.GetSettingKey("VideoPlayerModuleID")) Is Nothing Then
            If Not Integer.TryParse(Settings(Me.GetSettingKey("VideoPlayerModuleID")).ToString(), Me.settingVideoPlayerModuleID) Then
                Me.settingVideoPlayerModuleID = -1
            End If
        End If
        If Not Settings(Me.GetSettingKey("GalleryDetailTabID")) Is Nothing Then
            If Not Integer.TryParse(Settings(Me.GetSettingKey("GalleryDetailTabID")).ToString(), Me.settingGalleryDetailTabID) Then
                Me.settingGalleryDetailTabID = -1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds the list tab ID to the key when it is positive, e.g. ListTabID 57 turns "OrderBy" into
    ''' "OrderBy57", so one module can hold settings for several lists.
    ''' </summary>
    Protected Function GetSettingKey(ByVal settingKey As String) As String
        If ListTabID > 0 Then
            Return settingKey & ListTabID
        Else
            Return settingKey
        End If
    End Function

    'Articles Accessor
    Public Property ListTabID() As Integer
        Get
            Return _listTabid
        End Get
        Set(ByVal Value As Integer)
            _listTabid = Value

        End Set
    End Property
    ''' <summary>
    ''' Assigning a list here makes LoadArticles skip its queries and only filter and trim the given
    ''' list.
    ''' </summary>
    Public Property Articles() As List(Of InfoArticle)
        Get
            Return oArticles
        End Get
        Set(ByVal value As List(Of InfoArticle))
            oArticles = value
        End Set
    End Property
    ''' <summary>
    ''' Reads oArticles.Count directly, so oArticles must be set first, for example by LoadArticles.
    ''' </summary>
    Public ReadOnly Property ArticlesLoaded() As Integer
        Get
            Return oArticles.Count
        End Get
    End Property


    ''' <summary>
    ''' Uses the last entry of X-Forwarded-For when the header is present, e.g. "a, b, c" gives "c".
    ''' Otherwise it falls back to REMOTE_ADDR. Used only for search tracking.
    ''' </summary>
    Private Function getClientIPAddress() As String
        Dim strClientIP As String = Request.ServerVariables("HTTP_X_FORWARDED_FOR")
        If Not String.IsNullOrEmpty(strClientIP) Then
            Dim addressList() As String = strClientIP.Split(",")
            strClientIP = addressList(addressList.Length - 1).Trim()
        Else
            strClientIP = Request.ServerVariables("REMOTE_ADDR")
        End If
        Return strClientIP
    End Function

#End Region


    ''' <summary>
    ''' When True, LoadArticles keeps only articles with an image and applies the article limit
    ''' after that filter.
    ''' </summary>
    Public IsSlideShow As Boolean = False

    ''' <summary>
    ''' Shared result fields: LoadArticles, LoadCategories and LoadIssues write them,
    ''' Category_PopulateChildren reads oCategories, and derived controls render from them.
    ''' </summary>
    Protected oArticles As List(Of InfoArticle)
    Protected oCategories As List(Of InfoCategory)
    Protected oIssues As List(Of InfoIssue)
    ''' <summary>
    ''' Month and year filters and ID strings that only the date-filter branches of LoadArticles
    ''' read; both month and year must have values for those branches to run.
    ''' </summary>
    Protected intMonthFilter As Integer? = Nothing
    Protected intYearFilter As Integer? = Nothing
    Protected strContentTypeIDs As String
    Protected strCategoryIDs As String
End Class
