' Wraps the publishing module's article data access. Each public method hands its arguments to a
' method on the shared DataProvider.Instance(). For reads, the rows that come back are mapped into
' InfoArticle, InfoDateRange or InfoArticleFile objects through DNN's CBO helpers, which match
' columns to properties by name. Most listing methods are overload chains: shorter signatures fill
' in defaults and call the longest one, and only that one picks a provider query.
' GetArticlesWithFilters chooses among nine provider queries based on which ID lists are still
' non-empty after trimming, and it can reorder its result to follow an article ID order the caller
' gives. The class declares no fields, so its methods can be called in any order. The category and
' content type date queries first replace the module ID list with one from
' ControllerRalroRioModule.
#Region " Namespaces "
Imports DotNetNuke
Imports System
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI

Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Search

Imports RalroRio.DNN.Modules.Publishing.Base

#End Region

Namespace DAL

    ''' <summary>
    ''' Inherits ControllerBase and overrides its UpdateSeInfo and GetSeInfoById. Implements
    ''' IImportable through Import, which routes imported objects into the single-argument
    ''' AddArticle.
    ''' </summary>
    Public Class ControllerArticle
        Inherits ControllerBase
        Implements IImportable

#Region " Public Properties "
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' CBO.FillObject maps the first row of the provider reader onto a new InfoArticle. When
        ''' the reader has no row it yields Nothing, so callers such as GetSeInfoById can receive
        ''' Nothing for an unknown or filtered-out ID. Deleted is passed through unchanged; this
        ''' method does not interpret it.
        ''' </summary>
        Public Overloads Function GetArticle(ByVal ArticleID As Integer, ByVal Deleted As Boolean, ByVal PortalID As Integer) As InfoArticle
            Return CType(CBO.FillObject(DataProvider.Instance().GetArticle_(ArticleID, Deleted, PortalID), GetType(InfoArticle)), InfoArticle)
        End Function
        ''' <summary>
        ''' All eight arguments go to GetArticle_s unchanged. Unlike the filter and search methods
        ''' below, OrderDirection is not upper-cased here, so the caller must supply it in whatever
        ''' case the provider expects.
        ''' </summary>
        Public Overloads Function GetArticles(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal IncludeExpired As Boolean, ByVal PendingSocialPostingOnly As Boolean) As List(Of InfoArticle)
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().GetArticle_s(Deleted, PortalID, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection, IncludeExpired, PendingSocialPostingOnly))
        End Function
        ''' <summary>
        ''' The shortest filter overload fills these defaults: approved and published only, not
        ''' featured only, TopCount -1, expired excluded, empty content type and module ID lists,
        ''' and StartPosition 1. OrderDirection is upper-cased here and again in the full overload;
        ''' the second call changes nothing.
        ''' </summary>
        Public Overloads Function GetArticlesWithFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal CommaSeparatedCategoryIDs As String, ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, ByVal UseFilters As Boolean, ByVal CommaSeparatedArticleIDs As String, _
        ByVal Locale As String) As List(Of InfoArticle)
            Return GetArticlesWithFilters(Deleted, PortalID, OrderBy, OrderDirection.ToUpper(), CommaSeparatedCategoryIDs, CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, UseFilters, CommaSeparatedArticleIDs, True, True, False, -1, False, "", "", 1, Locale)
        End Function

        ''' <summary>
        ''' The middle overload keeps the caller's approval, publish, featured, TopCount and
        ''' StartPosition values. It adds IncludeExpired False and empty content type and module ID
        ''' lists before calling the full overload.
        ''' </summary>
        Public Overloads Function GetArticlesWithFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal CommaSeparatedCategoryIDs As String, ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, ByVal UseFilters As Boolean, ByVal CommaSeparatedArticleIDs As String, _
        ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal TopCount As Integer, ByVal StartPosition As Integer, ByVal Locale As String) As List(Of InfoArticle)
            Return GetArticlesWithFilters(Deleted, PortalID, OrderBy, OrderDirection, CommaSeparatedCategoryIDs, CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, UseFilters, CommaSeparatedArticleIDs, ApprovedOnly, PublishedOnly, FeaturedOnly, TopCount, False, "", "", StartPosition, Locale)
        End Function

        ''' <summary>
        ''' Preconditions: the four comma-separated ID lists, OrderBy and OrderDirection must not be
        ''' Nothing, because Trim, Equals and ToUpper are called on them. ContentTypeIDs and
        ''' RalroRioModuleIDs are passed to every provider query as received, without trimming.
        ''' StartPosition and TopCount are forwarded to every branch, so paging behaves the same
        ''' whichever query is chosen.
        ''' </summary>
        Public Overloads Function GetArticlesWithFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal CommaSeparatedCategoryIDs As String, ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, ByVal UseFilters As Boolean, ByVal CommaSeparatedArticleIDs As String, _
            ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal ContentTypeIDs As String, _
        ByVal RalroRioModuleIDs As String, ByVal StartPosition As Integer, ByVal Locale As String) As List(Of InfoArticle)
            'need to trim incoming parameters
            CommaSeparatedCategoryIDs = CommaSeparatedCategoryIDs.Trim(", ".ToCharArray())
            CommaSeparatedIssueIDs = CommaSeparatedIssueIDs.Trim(", ".ToCharArray())
            CommaSeparatedAuthorIDs = CommaSeparatedAuthorIDs.Trim(", ".ToCharArray())
            CommaSeparatedArticleIDs = CommaSeparatedArticleIDs.Trim(", ".ToCharArray())

            ' The flags are computed after trimming, so a list that held only separators, such as
            ' " , ,", counts as absent. Trim only strips commas and spaces at the ends. For
            ' example, " ,4,5, " becomes "4,5", while "4,,5" keeps its inner empty entry for the
            ' provider to handle.
            Dim hasCatIDs As Boolean = Not String.IsNullOrEmpty(CommaSeparatedCategoryIDs)
            Dim hasIssIDs As Boolean = Not String.IsNullOrEmpty(CommaSeparatedIssueIDs)
            Dim hasAuthorIDs As Boolean = Not String.IsNullOrEmpty(CommaSeparatedAuthorIDs)
            ' When UseFilters is False, the category, issue and author lists are ignored and only
            ' CommaSeparatedArticleIDs drives the ART query. The check against "NONE" is
            ' case-sensitive, so "none" takes this first branch and is sent to the provider as an
            ' ordinary OrderBy value.
            If Not UseFilters And Not OrderBy.Equals("NONE") Then
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_ART(PortalID, CommaSeparatedArticleIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            ElseIf Not UseFilters And OrderBy.Equals("NONE") Then
                ' With OrderBy "NONE", the ART result is passed through SortedArticles, so the
                ' returned order follows the sequence of IDs in CommaSeparatedArticleIDs rather
                ' than any database ordering. Articles the query returned whose IDs are not in
                ' that list are dropped.
                Return SortedArticles(CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_ART(PortalID, CommaSeparatedArticleIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)), CommaSeparatedArticleIDs)
            ElseIf hasCatIDs And hasIssIDs And hasAuthorIDs Then 'Filter by category, issue and author
                ' In filter mode, branches are tried from the most to the least specific, and
                ' CommaSeparatedArticleIDs is never sent to any filter query. For example,
                ' categories "3", issues "" and authors "9" fail the CAT_ISS_AUT and CAT_ISS tests
                ' and reach CAT_AUT, so only category 3 and author 9 narrow the result.
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_CAT_ISS_AUT(PortalID, CommaSeparatedCategoryIDs, CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            ElseIf hasCatIDs And hasIssIDs Then 'Filter by category and issue
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_CAT_ISS(PortalID, CommaSeparatedCategoryIDs, CommaSeparatedIssueIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            ElseIf hasCatIDs And hasAuthorIDs Then 'Filter by category and author
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_CAT_AUT(PortalID, CommaSeparatedCategoryIDs, CommaSeparatedAuthorIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            ElseIf hasIssIDs And hasAuthorIDs Then 'Filter by issue and author
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_ISS_AUT(PortalID, CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            ElseIf hasCatIDs Then 'Filter by category only
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_CAT(PortalID, CommaSeparatedCategoryIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))

            ElseIf hasIssIDs Then 'Filter by issue only
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_ISS(PortalID, CommaSeparatedIssueIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            ElseIf hasAuthorIDs Then 'Filter by author only
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_AUT(PortalID, CommaSeparatedAuthorIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            Else
                ' Reached when UseFilters is True but all three lists are empty after trimming.
                ' The NONE query then gets only the flag, ordering, paging, content type, module
                ' and locale arguments.
                Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_NONE(PortalID, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
            End If
        End Function

        ''' <summary>
        ''' This date query takes no StartPosition, so the provider receives no paging offset from
        ''' here, and TopCount is the only size limit. DateYear and DateMonth stay strings and are
        ''' not parsed or validated in this layer.
        ''' </summary>
        Public Function GetArticlesWithDateFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal DateYear As String, ByVal DateMonth As String, ByVal ApprovedOnly As Boolean, _
                                                            ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal RalroRioModuleIDs As String, ByVal settingPFContentTypeID As String, _
                                                            ByVal settingPFCategoryID As String, ByVal settingPFAuthorID As String, ByVal Locale As String) As List(Of InfoArticle)

            ' Unlike the category and content type date queries, the module ID list here is passed
            ' as received, without going through ControllerRalroRioModule. Only the single
            ' settingPF IDs narrow the result beyond year and month.
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_Article_Date(PortalID, DateYear, DateMonth, Deleted, ApprovedOnly, PublishedOnly,
                                                       FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount,
                                                       IncludeExpired, RalroRioModuleIDs, settingPFContentTypeID, settingPFCategoryID, settingPFAuthorID, Locale))
        End Function
        ''' <summary>
        ''' Delegates with an empty module ID context. The longer overload still replaces
        ''' RalroRioModuleIDs through GetLicensedRalroRioModuleIDs, so every call through this
        ''' overload is subject to that replacement as well.
        ''' </summary>
        Public Function GetArticlesWithCatDateFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal CommaSeparatedCategoryIDs As String, ByVal DateYear As String, ByVal DateMonth As String, ByVal ApprovedOnly As Boolean,
           ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal StartPosition As Integer, ByVal Locale As String) As List(Of InfoArticle)

            Return GetArticlesWithCatDateFilters(Deleted, PortalID, OrderBy, OrderDirection, CommaSeparatedCategoryIDs, DateYear, DateMonth, ApprovedOnly, PublishedOnly, FeaturedOnly, TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, "", StartPosition, Locale)
        End Function
        ''' <summary>
        ''' RalroRioModuelIDContext is used only as an argument to GetLicensedRalroRioModuleIDs and
        ''' never reaches the article query itself. Category IDs are sent without the trimming
        ''' GetArticlesWithFilters applies, so leading or trailing separators reach the provider
        ''' unchanged.
        ''' </summary>
        Public Function GetArticlesWithCatDateFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal CommaSeparatedCategoryIDs As String, ByVal DateYear As String, ByVal DateMonth As String, ByVal ApprovedOnly As Boolean,
           ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal RalroRioModuelIDContext As String, ByVal StartPosition As Integer, ByVal Locale As String) As List(Of InfoArticle)

            ' The caller's module ID list is not sent as given. It is replaced by the value
            ' GetLicensedRalroRioModuleIDs returns for this portal and context, and only that
            ' value reaches the query.
            RalroRioModuleIDs = New ControllerRalroRioModule().GetLicensedRalroRioModuleIDs(PortalID, RalroRioModuleIDs, RalroRioModuelIDContext)
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_CAT_DATE(PortalID, DateYear, DateMonth, CommaSeparatedCategoryIDs, Deleted, ApprovedOnly, PublishedOnly,
                                                        FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
        End Function
        ''' <summary>
        ''' Same defaulting as the category date overload: an empty context string is added, and the
        ''' call goes to the overload that rewrites the module ID list.
        ''' </summary>
        Public Function GetArticlesWithContentTypeDateFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal DateYear As String, ByVal DateMonth As String, ByVal ApprovedOnly As Boolean,
           ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal StartPosition As Integer, ByVal Locale As String) As List(Of InfoArticle)

            Return GetArticlesWithContentTypeDateFilters(Deleted, PortalID, OrderBy, OrderDirection, DateYear, DateMonth, ApprovedOnly, PublishedOnly, FeaturedOnly, TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, "", StartPosition, Locale)
        End Function
        Public Function GetArticlesWithContentTypeDateFilters(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal DateYear As String, ByVal DateMonth As String, ByVal ApprovedOnly As Boolean,
           ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal RalroRioModuelIDContext As String, ByVal StartPosition As Integer, ByVal Locale As String) As List(Of InfoArticle)

            ' The module ID list is narrowed the same way as in GetArticlesWithCatDateFilters, and
            ' a new ControllerRalroRioModule is created on each call. ContentTypeIDs itself is not
            ' rewritten; only the module list is replaced before the query runs.
            RalroRioModuleIDs = New ControllerRalroRioModule().GetLicensedRalroRioModuleIDs(PortalID, RalroRioModuleIDs, RalroRioModuelIDContext)
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_ContType_DATE(PortalID, DateYear, DateMonth, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
        End Function
        ''' <summary>
        ''' Unlike GetArticlesWithFilters, there is no trimming and no choice of query. All four ID
        ''' lists, including the article list, go together into the single EXPORT query whether or
        ''' not each is empty, so that query must cope with empty strings and stray separators
        ''' itself.
        ''' </summary>
        Public Overloads Function GetArticlesWithFiltersEXPORT(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, ByVal CommaSeparatedArticleIDs As String, _
       ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
       ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal StartPosition As Integer, ByVal Locale As String) As List(Of InfoArticle)

            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_EXPORT(PortalID, CommaSeparatedCategoryIDs, CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, CommaSeparatedArticleIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale))
        End Function
        ''' <summary>
        ''' The DNN search overloads form two chains. This one and the ten-argument version call the
        ''' provider overload that also takes Locale and module IDs. The seven- and eight-argument
        ''' versions call the overload that takes neither. Here IncludeExpired defaults to False.
        ''' </summary>
        Public Overloads Function GetArticlesDNNSearch(ByVal PortalID As Integer,
       ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean,
       ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal Locale As String, ByVal RalroRioModuleIDs As String) As List(Of InfoArticle)

            Return GetArticlesDNNSearch(PortalID, Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection, TopCount, False, Locale, RalroRioModuleIDs)
        End Function
        Public Overloads Function GetArticlesDNNSearch(ByVal PortalID As Integer,
        ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean,
        ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, ByVal Locale As String, ByVal RalroRioModuleIDs As String) As List(Of InfoArticle)

            ' Locale and RalroRioModuleIDs come last in this provider overload, after
            ' IncludeExpired, in the same order as this method's own parameters.
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_DNN_SEARCH(PortalID, Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired, Locale, RalroRioModuleIDs))
        End Function
        Public Overloads Function GetArticlesDNNSearch(ByVal PortalID As Integer,
       ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean,
       ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean) As List(Of InfoArticle)

            ' This provider overload receives no locale and no module ID list, so any narrowing by
            ' language or module has to be done inside the provider query or by the caller on the
            ' returned list.
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().Get_Article_With_Filter_DNN_SEARCH(PortalID, Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired))
        End Function
        Public Overloads Function GetArticlesDNNSearch(ByVal PortalID As Integer,
       ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean,
       ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer) As List(Of InfoArticle)

            ' Defaults IncludeExpired to False and stays in the chain without locale or module
            ' IDs.
            Return GetArticlesDNNSearch(PortalID, Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection, TopCount, False)
        End Function


        ''' <summary>
        ''' The five Search flags, DateType and the StartDate and EndDate range are forwarded
        ''' without checks. Which fields are matched against CommaSeparatedTitleKeywords, and how
        ''' DateType selects a date column, is decided entirely by the provider query. Each include
        ''' list has a matching exclude list, passed in include-then-exclude pairs.
        ''' </summary>
        Public Function GetArticlesSearch(ByVal PortalID As Integer, ByVal CommaSeparatedTitleKeywords As String, ByVal CommaSeparatedAuthorIDs As String, ByVal CommaSeparatedExcludedAuthorIDs As String,
       ByVal CommaSeparatedCategoryIDs As String, ByVal CommaSeparatedExcludedCategoryIDs As String, ByVal CommaSeparatedContentTypeIDs As String, ByVal CommaSeparatedExcludedContentTypeIDs As String, ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedExcludedIssueIDs As String,
       ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean,
       ByVal IncludeExpired As Boolean,
       ByVal DateType As String, ByVal StartDate As Date, ByVal EndDate As Date,
       ByVal OrderBy As String, ByVal OrderDirection As String, ByVal SearchTitle As Boolean, ByVal SearchKeywords As Boolean, ByVal SearchSubtitle As Boolean, ByVal SearchDescription As Boolean, ByVal SearchDetails As Boolean, ByVal TopCount As Integer, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoArticle)

            ' The provider takes RalroRioModuleIDs right after the excluded issue IDs, not at the
            ' end as in this method's signature. Keep that position if parameters change.
            ' OrderDirection must be non-Nothing because of ToUpper.
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().GetArticlesSearch(PortalID, CommaSeparatedTitleKeywords, CommaSeparatedAuthorIDs, CommaSeparatedExcludedAuthorIDs, CommaSeparatedCategoryIDs, CommaSeparatedExcludedCategoryIDs, CommaSeparatedContentTypeIDs, CommaSeparatedExcludedContentTypeIDs, CommaSeparatedIssueIDs, CommaSeparatedExcludedIssueIDs, RalroRioModuleIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, IncludeExpired, DateType, StartDate, EndDate, OrderBy, OrderDirection.ToUpper(), SearchTitle, SearchKeywords, SearchSubtitle, SearchDescription, SearchDetails, TopCount, Locale))
        End Function
        ''' <summary>
        ''' Takes no ordering, paging or TopCount arguments, so the size and order of the list are
        ''' whatever GetArticlesSearchEvents returns. The module ID list comes second here, right
        ''' after PortalID, in both this signature and the provider call.
        ''' </summary>
        Public Function GetArticlesSearchEvents(ByVal PortalID As Integer, ByVal RalroRioModuleIDs As String, ByVal CommaSeparatedContentTypeIDs As String, ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, ByVal IncludeExpired As Boolean, ByVal DateType As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal Locale As String) As List(Of InfoArticle)

            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().GetArticlesSearchEvents(PortalID, RalroRioModuleIDs, CommaSeparatedContentTypeIDs, Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, IncludeExpired, DateType, StartDate, EndDate, Locale))
        End Function

        ''' <summary>
        ''' The provider's integer is returned as is, without any CBO mapping, so whatever value the
        ''' provider uses for a missing sibling in that locale reaches the caller unchanged.
        ''' </summary>
        Public Function GetArticleIDBySiblingID(ByVal SiblingID As Integer, ByVal Locale As String) As Integer
            Return DataProvider.Instance().Get_ArticleID_BySiblingID(SiblingID, Locale)
        End Function

        ''' <summary>
        ''' Takes no locale, so the provider decides which sibling rows come back for ArticleID
        ''' within PortalID. The rows are mapped to InfoArticle objects in the order the reader
        ''' returns them.
        ''' </summary>
        Public Function GetAllSiblingArticlesByArticleID(ByVal PortalID As Integer, ByVal ArticleID As Integer) As List(Of InfoArticle)
            Return CBO.FillCollection(Of InfoArticle)(DataProvider.Instance().GetAllSiblingArticlesByArticleID(PortalID, ArticleID))
        End Function

        ''' <summary>
        ''' CType converts the incoming object to InfoArticle. An object of another type makes the
        ''' conversion throw InvalidCastException, and Nothing passes through and then fails when
        ''' AddArticle reads PortalID. The integer returned is whatever AddArticle returns.
        ''' </summary>
        Public Function Import(ByVal objArticle_ As Object) As Integer Implements IImportable.Import
            Return AddArticle(CType(objArticle_, InfoArticle))
        End Function
        ''' <summary>
        ''' Passes the object's stored field values to AddArticle_ in the provider's positional
        ''' order, ending with SiblingID. A property added to InfoArticle is not saved unless it is
        ''' inserted here at the matching provider position. The integer returned comes straight
        ''' from the provider.
        ''' </summary>
        Public Function AddArticle(ByVal objArticle_ As InfoArticle) As Integer
            Return DataProvider.Instance.AddArticle_(objArticle_.PortalID, objArticle_.CreatedByUserID, objArticle_.CurrentOwnerUserID, objArticle_.CreatedDate, objArticle_.Title, objArticle_.SubTitle, objArticle_.Description, objArticle_.Approved, objArticle_.Featured,
                                                     objArticle_.ArticleText, objArticle_.ArticleTextOptions, objArticle_.PostedArticleText, objArticle_.NonHtmlContent, objArticle_.NonHtmlContentOption, objArticle_.ImageFile, objArticle_.NumberOfViews, objArticle_.ModuleID, objArticle_.PublishedByUserID, objArticle_.PublishDate, objArticle_.ExpireDate, objArticle_.LastModifiedDate, objArticle_.SearchKeyWords, objArticle_.DirectToPDF, objArticle_.PdfFileName, objArticle_.CustomAuthorship, objArticle_.Authorship, _
                                                     objArticle_.ContributorLabel, objArticle_.IssueToPublishUnder, objArticle_.IssueIsActive, objArticle_.MediaType, objArticle_.ActiveIssueRequired, _
                                                     objArticle_.AverageRating, objArticle_.SEOModified, objArticle_.SEOTitle, objArticle_.URLTitle, objArticle_.SEODescription, objArticle_.SEOKeywords, objArticle_.CalloutEnabled, objArticle_.LeadGenerationEnabled, objArticle_.AuthorizedUserTemplate, objArticle_.UnauthorizedUserTemplate, objArticle_.Deleted, objArticle_.NumberOfEmails, objArticle_.NumberOfComments, objArticle_.DisplayRelatedArticlesType1, objArticle_.DisplayRelatedArticlesType2, objArticle_.DisplayRelatedArticlesType3, objArticle_.LastCalloutInjectDate, objArticle_.NumberOfRecommendations, _
                                                     objArticle_.LegacyArticleID, objArticle_.DetailTabID, objArticle_.SNHost, objArticle_.SNFacebookText, objArticle_.SNFacebookSubmitted, objArticle_.SNFacebookSubmitPending, objArticle_.SNFacebookSubmittedTo, objArticle_.SNFacebookSubmitByProfile, objArticle_.SNTwitterText, objArticle_.SNTwitterSubmitted, objArticle_.SNTwitterSubmitPending, objArticle_.ContentTypeID, objArticle_.RalroRioModuleID, objArticle_.MainCategoryID, objArticle_.Locale,
                                                     objArticle_.ExtensionString1, objArticle_.ExtensionString2, objArticle_.ExtensionString3, objArticle_.ExtensionString4, objArticle_.ExtensionString5, objArticle_.ExtensionString6, objArticle_.ExtensionString7, objArticle_.ExtensionString8, objArticle_.ExtensionString9, objArticle_.ExtensionString10, objArticle_.ExtensionDate1, objArticle_.ExtensionDate2, objArticle_.ExtensionDate3, objArticle_.ExtensionDate4, _
                                                     objArticle_.ExtensionDate5, objArticle_.ExtensionBool1, objArticle_.ExtensionBool2, objArticle_.ExtensionBool3, objArticle_.ExtensionBool4, objArticle_.ExtensionBool5, objArticle_.ExtensionBigString1, objArticle_.ExtensionBigString2, objArticle_.ExtensionBigString3, objArticle_.ExtensionBigString4, objArticle_.ExtensionBigString5, objArticle_.ExtensionInteger1, objArticle_.ExtensionInteger2, objArticle_.ExtensionInteger3, objArticle_.ExtensionInteger4, objArticle_.ExtensionInteger5,
                                                     objArticle_.SiblingID)

        End Function
        ''' <summary>
        ''' Identical to the single-argument AddArticle except that AllLocales, DefaultLocale and
        ''' CurrentLocale are appended after SiblingID. This selects the provider overload that
        ''' receives the locale list. Import always uses the overload without locales.
        ''' </summary>
        Public Function AddArticle(ByVal objArticle_ As InfoArticle, ByVal AllLocales As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
            Return DataProvider.Instance.AddArticle_(objArticle_.PortalID, objArticle_.CreatedByUserID, objArticle_.CurrentOwnerUserID, objArticle_.CreatedDate, objArticle_.Title, objArticle_.SubTitle, objArticle_.Description, objArticle_.Approved, objArticle_.Featured,
                                                     objArticle_.ArticleText, objArticle_.ArticleTextOptions, objArticle_.PostedArticleText, objArticle_.NonHtmlContent, objArticle_.NonHtmlContentOption, objArticle_.ImageFile, objArticle_.NumberOfViews, objArticle_.ModuleID, objArticle_.PublishedByUserID, objArticle_.PublishDate, objArticle_.ExpireDate, objArticle_.LastModifiedDate, objArticle_.SearchKeyWords, objArticle_.DirectToPDF, objArticle_.PdfFileName, objArticle_.CustomAuthorship, objArticle_.Authorship, _
                                                     objArticle_.ContributorLabel, objArticle_.IssueToPublishUnder, objArticle_.IssueIsActive, objArticle_.MediaType, objArticle_.ActiveIssueRequired, _
                                                     objArticle_.AverageRating, objArticle_.SEOModified, objArticle_.SEOTitle, objArticle_.URLTitle, objArticle_.SEODescription, objArticle_.SEOKeywords, objArticle_.CalloutEnabled, objArticle_.LeadGenerationEnabled, objArticle_.AuthorizedUserTemplate, objArticle_.UnauthorizedUserTemplate, objArticle_.Deleted, objArticle_.NumberOfEmails, objArticle_.NumberOfComments, objArticle_.DisplayRelatedArticlesType1, objArticle_.DisplayRelatedArticlesType2, objArticle_.DisplayRelatedArticlesType3, objArticle_.LastCalloutInjectDate, objArticle_.NumberOfRecommendations, _
                                                     objArticle_.LegacyArticleID, objArticle_.DetailTabID, objArticle_.SNHost, objArticle_.SNFacebookText, objArticle_.SNFacebookSubmitted, objArticle_.SNFacebookSubmitPending, objArticle_.SNFacebookSubmittedTo, objArticle_.SNFacebookSubmitByProfile, objArticle_.SNTwitterText, objArticle_.SNTwitterSubmitted, objArticle_.SNTwitterSubmitPending, objArticle_.ContentTypeID, objArticle_.RalroRioModuleID, objArticle_.MainCategoryID, objArticle_.Locale,
                                                     objArticle_.ExtensionString1, objArticle_.ExtensionString2, objArticle_.ExtensionString3, objArticle_.ExtensionString4, objArticle_.ExtensionString5, objArticle_.ExtensionString6, objArticle_.ExtensionString7, objArticle_.ExtensionString8, objArticle_.ExtensionString9, objArticle_.ExtensionString10, objArticle_.ExtensionDate1, objArticle_.ExtensionDate2, objArticle_.ExtensionDate3, objArticle_.ExtensionDate4, _
                                                     objArticle_.ExtensionDate5, objArticle_.ExtensionBool1, objArticle_.ExtensionBool2, objArticle_.ExtensionBool3, objArticle_.ExtensionBool4, objArticle_.ExtensionBool5, objArticle_.ExtensionBigString1, objArticle_.ExtensionBigString2, objArticle_.ExtensionBigString3, objArticle_.ExtensionBigString4, objArticle_.ExtensionBigString5, objArticle_.ExtensionInteger1, objArticle_.ExtensionInteger2, objArticle_.ExtensionInteger3, objArticle_.ExtensionInteger4, objArticle_.ExtensionInteger5,
                                                      objArticle_.SiblingID, AllLocales, DefaultLocale, CurrentLocale)

        End Function


        ''' <summary>
        ''' Not every stored field is written. ArticleTextOptions, IssueIsActive, NumberOfEmails,
        ''' NumberOfComments, NumberOfRecommendations, the DisplayRelatedArticlesType flags,
        ''' LegacyArticleID, RalroRioModuleID and MainCategoryID are not passed, so changes to them
        ''' on the object are not saved by this call. They have their own update methods in this
        ''' class. RequiredAuthorizationForList is passed here although AddArticle does not pass it.
        ''' </summary>
        Public Sub UpdateArticle(ByVal objArticle_ As InfoArticle)
            ' ArticleID selects the row, and CreatedDate, CreatedByUserID and NumberOfViews are
            ' written back too. Updating from a partly filled InfoArticle therefore overwrites
            ' those columns with whatever the object holds, so load the article first and change
            ' only the properties meant to change.
            DataProvider.Instance.UpdateArticle_(objArticle_.ArticleID, objArticle_.PortalID, objArticle_.CreatedByUserID, objArticle_.CurrentOwnerUserID, objArticle_.CreatedDate, objArticle_.Title, objArticle_.SubTitle, objArticle_.Description, objArticle_.Approved, objArticle_.Featured, objArticle_.ArticleText,
                                                 objArticle_.PostedArticleText, objArticle_.NonHtmlContent, objArticle_.NonHtmlContentOption, objArticle_.ImageFile, objArticle_.NumberOfViews, objArticle_.ModuleID, objArticle_.PublishedByUserID, objArticle_.PublishDate, objArticle_.ExpireDate, objArticle_.LastModifiedDate, objArticle_.SearchKeyWords, objArticle_.DirectToPDF, objArticle_.PdfFileName, objArticle_.CustomAuthorship, objArticle_.Authorship, objArticle_.ContributorLabel, objArticle_.IssueToPublishUnder, objArticle_.MediaType, objArticle_.ActiveIssueRequired, objArticle_.AverageRating,
                                                 objArticle_.SEOModified, objArticle_.SEOTitle, objArticle_.URLTitle, objArticle_.SEODescription, objArticle_.SEOKeywords,
                                                 objArticle_.CalloutEnabled, objArticle_.LeadGenerationEnabled, objArticle_.AuthorizedUserTemplate, objArticle_.UnauthorizedUserTemplate, objArticle_.Deleted, objArticle_.LastCalloutInjectDate, objArticle_.DetailTabID, objArticle_.SNHost, objArticle_.SNFacebookText, objArticle_.SNFacebookSubmitted, objArticle_.SNFacebookSubmitPending, objArticle_.SNFacebookSubmittedTo, objArticle_.SNFacebookSubmitByProfile, objArticle_.SNTwitterText, objArticle_.SNTwitterSubmitted, objArticle_.SNTwitterSubmitPending, objArticle_.ContentTypeID, objArticle_.RequiredAuthorizationForList, objArticle_.Locale,
                                                 objArticle_.ExtensionString1, objArticle_.ExtensionString2, objArticle_.ExtensionString3, objArticle_.ExtensionString4, objArticle_.ExtensionString5, objArticle_.ExtensionString6, objArticle_.ExtensionString7, objArticle_.ExtensionString8,
                                                 objArticle_.ExtensionString9, objArticle_.ExtensionString10, objArticle_.ExtensionDate1, objArticle_.ExtensionDate2, objArticle_.ExtensionDate3,
                                                 objArticle_.ExtensionDate4, objArticle_.ExtensionDate5, objArticle_.ExtensionBool1, objArticle_.ExtensionBool2, objArticle_.ExtensionBool3,
                                                 objArticle_.ExtensionBool4, objArticle_.ExtensionBool5, objArticle_.ExtensionBigString1, objArticle_.ExtensionBigString2,
                                                 objArticle_.ExtensionBigString3, objArticle_.ExtensionBigString4, objArticle_.ExtensionBigString5, objArticle_.ExtensionInteger1,
                                                 objArticle_.ExtensionInteger2, objArticle_.ExtensionInteger3, objArticle_.ExtensionInteger4, objArticle_.ExtensionInteger5,
                                                 objArticle_.SiblingID)
        End Sub
        ''' <summary>
        ''' Writes only the two user templates, DetailTabID, RequiredAuthorizationForList and
        ''' SiblingID, keyed by ArticleID with no PortalID. Every other field on the object is
        ''' ignored, which allows publication settings to be saved without touching content.
        ''' </summary>
        Public Sub UpdateArticleForPublication(ByVal objArticle_ As InfoArticle)
            DataProvider.Instance.UpdateArticleForPublication_(objArticle_.ArticleID, objArticle_.AuthorizedUserTemplate, objArticle_.UnauthorizedUserTemplate, objArticle_.DetailTabID, objArticle_.RequiredAuthorizationForList, objArticle_.SiblingID)
        End Sub
        ''' <summary>
        ''' Writes the main category separately, because neither AddArticle's field order nor
        ''' UpdateArticle includes MainCategoryID.
        ''' </summary>
        Public Sub UpdateArticleMainCategoryID(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal MainCategoryID As Integer)
            DataProvider.Instance.UpdateArticleMainCategoryID_(ArticleID, PortalID, MainCategoryID)
        End Sub

        'Assigns author rights for section
        Public Sub UpdateCurrentOwnerUserID(ByVal PortalID As Integer, ByVal ArticleIDs As String, ByVal ReceiverUserID As Integer)
            ' ArticleIDs is passed as one string, so several articles can be reassigned to
            ' ReceiverUserID in a single provider call. How the string is split is up to
            ' UpdateArticle_Receiver.
            DataProvider.Instance().UpdateArticle_Receiver(PortalID, ArticleIDs, ReceiverUserID)
        End Sub

        ''' <summary>
        ''' Acts on the single article named by ArticleID. UpdateArticlesIssueInfo below applies the
        ''' same IssueDate and IssueIsActive to every article matched by IssueID, and is the only
        ''' way this class writes IssueIsActive other than AddArticle.
        ''' </summary>
        Public Sub UpdateArticleIssueInfo(ByVal PortalID As Integer, ByVal ArticleID As Integer, ByVal IssueDate As DateTime, ByVal IssueIsActive As Boolean)
            DataProvider.Instance.UpdateArticleIssueInfo(PortalID, ArticleID, IssueDate, IssueIsActive)
        End Sub
        Public Sub UpdateArticlesIssueInfo(ByVal PortalID As Integer, ByVal IssueID As Integer, ByVal IssueDate As DateTime, ByVal IssueIsActive As Boolean)
            DataProvider.Instance.UpdateArticlesIssueInfo(PortalID, IssueID, IssueDate, IssueIsActive)
        End Sub
        ''' <summary>
        ''' Stores FullFilename as given. The name is not checked against the file system here, so
        ''' any path the caller builds is saved.
        ''' </summary>
        Public Sub UpdateArticleImageFile(ByVal PortalID As Integer, ByVal ArticleID As Integer, ByVal FullFilename As String)
            DataProvider.Instance.UpdateArticleImageFile(PortalID, ArticleID, FullFilename)
        End Sub

        'Set approved admin status of articles as true by list of article ids
        Public Sub ApproveArticleList(ByVal PortalID As Integer, ByVal CommaSeparatedArticleIDs As String)
            ' Only ever approves: this class has no list method that clears approval.
            ' UpdateFeatureArticleList below takes the target Featured value instead, so it can
            ' both set and clear.
            DataProvider.Instance().UpdateArticle_Approve(PortalID, CommaSeparatedArticleIDs)
        End Sub
        Public Sub UpdateFeatureArticleList(ByVal PortalID As Integer, ByVal CommaSeparatedArticleIDs As String, ByVal Featured As Boolean)
            ' The same Featured value is applied to every ID in the list; mixed states require
            ' separate calls.
            DataProvider.Instance().UpdateArticle_Feature(PortalID, CommaSeparatedArticleIDs, Featured)
        End Sub

        Public Sub UpdateArticleRelatedTypeDisplay(ByVal PortalID As Integer, ByVal ArticleID As Integer, ByVal DisplayRelatedArticlesType1 As Boolean, ByVal DisplayRelatedArticlesType2 As Boolean, ByVal DisplayRelatedArticlesType3 As Boolean)
            ' The three flags are always written together, so a caller changing one must pass the
            ' current values of the other two.
            DataProvider.Instance().UpdateArticle_RelatedTypeDisplay(PortalID, ArticleID, DisplayRelatedArticlesType1, DisplayRelatedArticlesType2, DisplayRelatedArticlesType3)
        End Sub
        Public Sub DeleteArticle(ByVal ArticleID As Integer, ByVal PortalID As Integer)
            ' Only ArticleID and PortalID are forwarded. Whether the row is removed or flagged is
            ' decided by DeleteArticle_, and GetArticle's Deleted parameter is how callers ask for
            ' rows in either state.
            DataProvider.Instance.DeleteArticle_(ArticleID, PortalID)
        End Sub
        Public Sub IncrementNumberOfEmails(ByVal ArticleID As Integer, ByVal PortalID As Integer)
            ' The counter is incremented inside the provider rather than read, changed and saved
            ' here, so no InfoArticle needs loading and concurrent increments are left to the
            ' provider.
            DataProvider.Instance.UpdateArticle_IncrementNumberOfEmails(ArticleID, PortalID)
        End Sub
        Public Sub IncrementNumberOfViews(ByVal ArticleID As Integer, ByVal PortalID As Integer)
            ' Same pattern as IncrementNumberOfEmails: only the IDs are sent, and the increment is
            ' done by the provider call.
            DataProvider.Instance.UpdateArticle_IncrementNumberOfViews(ArticleID, PortalID)
        End Sub
        Public Sub IncrementNumberOfRecommendations(ByVal ArticleID As Integer, ByVal PortalID As Integer)
            ' Same pattern as the other increments. NumberOfRecommendations is not written by
            ' UpdateArticle, so this call and AddArticle's initial value are the only ways it
            ' changes from this class.
            DataProvider.Instance.UpdateArticle_IncrementNumberOfRecommendations(ArticleID, PortalID)
        End Sub

        Public Function GetDateRange(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal PortalID As Integer, ByVal Locale As String) As List(Of InfoDateRange)
            ' Maps each provider row to an InfoDateRange for the portal and locale. StartDate and
            ' EndDate are forwarded without checking that the start precedes the end.
            Return CBO.FillCollection(Of InfoDateRange)(DataProvider.Instance().GetDateRange(StartDate, EndDate, PortalID, Locale))
        End Function

        Public Function GetDateRangeForCategory(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal PortalID As Integer, ByVal CategoryID As Integer, ByVal AuthorID As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoDateRange)
            ' Adds category, author, content type and module narrowing to GetDateRange. CategoryID
            ' and AuthorID are single integers, while the other two are list strings passed
            ' through unchanged.
            Return CBO.FillCollection(Of InfoDateRange)(DataProvider.Instance().GetDateRangeForCategory(StartDate, EndDate, PortalID, CategoryID, AuthorID, ContentTypeIDs, RalroRioModuleIDs, Locale))
        End Function

        Public Sub DELETE_ALL_DATA_HARD_NO_UNDO(ByVal PortalID As Integer)
            ' Passes the portal ID straight to the provider. This layer adds no confirmation or
            ' guard, so anything that calls it reaches the provider immediately.
            DataProvider.Instance().DELETE_ALL_DATA_HARD_NO_UNDO(PortalID)
        End Sub

        Public Sub AddPermissionToRalrorioModule(ByVal SrcPortalDesktopModuleID As Integer, ByVal DestPortalDesktopModuleID As Integer)
            ' Both desktop module IDs go to the provider, which decides what is copied from the
            ' source to the destination.
            DataProvider.Instance().AddPermissiontoRalrorioModules(SrcPortalDesktopModuleID, DestPortalDesktopModuleID)
        End Sub

        'sorting articles array by ArticleIDs order
        Private Function SortedArticles(articles As List(Of InfoArticle), articleids As String) As List(Of InfoArticle)
            ' articleids must not be Nothing, because Split is called on it. Split on commas keeps
            ' empty pieces, which then fail to parse and are skipped below.
            Dim artIDs As String() = articleids.Split(",".ToCharArray())

            Dim IDsInt As Integer
            Dim artsort As New List(Of InfoArticle)()
            Dim artdic As New Dictionary(Of Integer, InfoArticle)()

            ' The query result is indexed by ArticleID. Dictionary.Add throws ArgumentException if
            ' two rows share an ArticleID, and the exception leaves this method because this loop
            ' is outside the Try.
            For IDs As Integer = 0 To articles.Count - 1
                artdic.Add(articles(IDs).ArticleID, articles(IDs))
            Next

            ' Builds the output in the order of the ID string. For example, "12, 7, x, 30" with
            ' fetched articles 7 and 12 gives [12, 7]: "x" fails Integer.Parse, 30 has no fetched
            ' row, and both are skipped. A repeated ID adds the same object twice.
            For IDs As Integer = 0 To artIDs.Length - 1
                Try
                    ' Trim allows spaces around each ID. Any parse failure, such as text or an
                    ' overflowing number, is caught by the empty Catch, so that token simply
                    ' contributes nothing.
                    IDsInt = Integer.Parse(artIDs(IDs).Trim())
                    If (artdic.ContainsKey(IDsInt)) Then
                        artsort.Add(artdic.Item(IDsInt))
                    End If
                Catch ex As Exception

                End Try
            Next
            ' The result can be shorter than the query result, since fetched articles whose IDs
            ' are absent from articleids are never added.
            Return artsort
        End Function

#End Region

#Region " ISearchable Implementations "
        'The module contorller search method has been overriden. Search now solely takes place in Core\SearchBase.

        Public Overrides Sub UpdateSeInfo(ByVal EntityID As Integer, ByVal infoObject As InfoObjectBase)
            ' Copies the five Se values of the base info object into the article's SEO columns for
            ' EntityID. No PortalID is sent, so EntityID alone identifies the article.
            DataProvider.Instance.UpdateArticleSeInfo(EntityID, infoObject.SeModified, infoObject.SeTitle, infoObject.SeUrlTitle, infoObject.SeDescription, infoObject.SeKeywords)
        End Sub

        Public Overrides Function GetSeInfoById(ByVal EntityID As Integer, ByVal PortalId As Integer) As InfoObjectBase
            ' Always asks for non-deleted articles. A deleted or unknown ID therefore returns
            ' Nothing through GetArticle's FillObject, and the caller of this override must handle
            ' that.
            Dim objInfo As InfoArticle = GetArticle(EntityID, False, PortalId)
            Return objInfo
        End Function

        Public Sub UpdateAllEntitiesLocale(ByVal PortalId As Integer, ByVal DefaultLocale As String)
            ' DefaultLocale is applied across the portal's entities by the provider in one call.
            ' Nothing here checks that the locale is valid.
            DataProvider.Instance.UpdateAllEntitiesLocale_(PortalId, DefaultLocale)
        End Sub
        Public Sub AddLocationsForNewLocales(ByVal PortalId As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
            ' NewLocaleString is forwarded as one string alongside DefaultLocale; splitting it
            ' into individual locales is left to the provider.
            DataProvider.Instance.AddLocationsForNewLocales_(PortalId, NewLocaleString, DefaultLocale)
        End Sub
        Public Sub DeleteTabsAndModulesForUninstall(ByVal TabID As Integer, ByVal DesktopModuleIDs As String, ByVal PortalID As Integer)
            ' DesktopModuleIDs travels as a single string with the tab and portal IDs, and the
            ' provider removes the matching tabs and modules.
            DataProvider.Instance.DeleteTabsAndModulesForUninstall_(TabID, DesktopModuleIDs, PortalID)
        End Sub
        Public Sub DeleteLicenseByModuleType(ByVal ModuleType As String, ByVal PortalID As Integer)
            ' ModuleType is passed as text and matched by the provider within PortalID.
            DataProvider.Instance.DeleteLicenseByModuleType_(ModuleType, PortalID)
        End Sub


        Public Function UpdateAllEntitiesForVideoUpgrade() As List(Of InfoArticleFile)

            ' Returns the rows the provider call yields, mapped to InfoArticleFile objects. Any
            ' changes to stored data happen inside the provider, and this method only collects the
            ' returned list.
            Return CBO.FillCollection(Of InfoArticleFile)(DataProvider.Instance().UpdateAllEntitiesForVideoUpgrade())

        End Function


#End Region

    End Class
End Namespace
