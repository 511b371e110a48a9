' Reads and writes authors through DataProvider, mapping result rows to InfoAuthor with
' DotNetNuke's CBO. Most getters differ only in the filters they pass through: portal, the Deleted
' flag, locale, a string of module IDs, author type, category, content type IDs or search text.
' Beyond the add, update and delete calls, it plugs into three shared contracts. IImportable adds
' an imported author, and ISelectData supplies the author list for one module. The ControllerBase
' overrides load an author as InfoObjectBase and save its Se fields and templates.
Imports System.Collections.Generic

Imports DotNetNuke
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security

Namespace DAL

Public Class ControllerAuthor
    Inherits ControllerBase
    Implements IImportable
    Implements ISelectData

#Region "GetMethods"

    ''' <summary>
    ''' Unlike GetAuthors, no module filter is sent; the provider receives only the portal, the
    ''' Deleted flag and the locale.
    ''' </summary>
    Public Function GetAuthorsForAllModules(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthorsForAllModules(PortalID, Deleted, Locale))

    End Function

    ''' <summary>
    ''' RalroRioModuleIDs goes to the provider as one string, as given.
    ''' </summary>
    Public Function GetAuthors(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthor_s(PortalID, Deleted, RalroRioModuleIDs, Locale))

    End Function

    ''' <summary>
    ''' Same filters as GetAuthors, with the author Type added in front.
    ''' </summary>
    Public Function GetAuthorsByType(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthor_sByType(Type, PortalID, Deleted, RalroRioModuleIDs, Locale))

    End Function

    ''' <summary>
    ''' Calls a separate provider routine for the dual-list control, using the same filters as
    ''' GetAuthorsByType.
    ''' </summary>
    Public Function GetAuthorsByTypeForDualList(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthor_sByTypeForDualListControl(Type, PortalID, Deleted, RalroRioModuleIDs, Locale))

    End Function

    ''' <summary>
    ''' SearchText is passed through unchanged, so matching happens in the provider.
    ''' </summary>
    Public Function GetAuthorsByTypeWithSearchText(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String, ByVal SearchText As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthor_sByType_WithSearchText(Type, PortalID, Deleted, RalroRioModuleIDs, Locale, SearchText))

    End Function

    ''' <summary>
    ''' Returns a single author, or Nothing when CBO.FillObject finds no row; GetSeInfoById depends
    ''' on this call.
    ''' </summary>
    Public Function GetAuthor(ByVal AuthorID As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean) As InfoAuthor

        Return CType(CBO.FillObject(DataProvider.Instance().GetAuthor_(AuthorID, PortalID, Deleted), GetType(InfoAuthor)), InfoAuthor)

    End Function

    ''' <summary>
    ''' CommaSeparatedAuthorIDs is sent as one string, e.g. "3,7,9". The flag here is named
    ''' NotDeletedOnly rather than Deleted.
    ''' </summary>
    Public Function GetAuthorsByIDList(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CommaSeparatedAuthorIDs As String, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthor_sByIDList(PortalID, NotDeletedOnly, CommaSeparatedAuthorIDs, Locale))

    End Function

    Public Function GetAuthorsByArticleID(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthorsByArticleID(ArticleID, PortalID, Deleted))

    End Function

#End Region

#Region "Navigation Option Selection Data"

    ''' <summary>
    ''' Parameter order differs between these navigation getters; compare CategoryID's position here
    ''' with GetAuthorsByTypeAndCategoryForNavigation. Match each provider signature exactly when
    ''' changing them.
    ''' </summary>
    Public Function GetAuthorsByTypeForNavigation(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthorsByTypeForNavigation(Type, PortalID, Deleted, ContentTypeIDs, RalroRioModuleIDs, CategoryID, Locale))

    End Function

    Public Function GetAuthorsByModuleForNavigation(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthorsByModuleForNavigation(PortalID, Deleted, ContentTypeIDs, RalroRioModuleIDs, CategoryID, Locale))

    End Function

    Public Function GetAuthorsByTypeAndCategoryForNavigation(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal CategoryID As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthorsByTypeAndCategoryForNavigation(Type, PortalID, Deleted, CategoryID, ContentTypeIDs, RalroRioModuleIDs, Locale))

    End Function

    ''' <summary>
    ''' AuthorIDs is one more string filter, applied on top of content type, module and category.
    ''' </summary>
    Public Function GetAuthorsByTypeForNavigation_WithFilter(ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal AuthorIDs As String, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal Locale As String) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAuthorsByTypeForNavigation_WithFilter(ContentTypeIDs, RalroRioModuleIDs, CategoryID, AuthorIDs, PortalID, Deleted, Locale))

    End Function

    ''' <summary>
    ''' Takes PortalID before AuthorID, the reverse of GetAuthor's order.
    ''' </summary>
    Public Function GetAllSiblingAuthorsByAuthorID(ByVal PortalID As Integer, ByVal AuthorID As Integer) As List(Of InfoAuthor)

        Return CBO.FillCollection(Of InfoAuthor)(DataProvider.Instance().GetAllSiblingAuthorsByAuthorID(PortalID, AuthorID))

    End Function

#End Region

#Region "Business Object Methods"

    Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
        ' Uses the short AddAuthor overload, so no locale strings reach the provider for imported
        ' authors.
        Return AddAuthor(CType(item, InfoAuthor))
    End Function

    ''' <summary>
    ''' Sends the same fields as the short overload, plus AllLocalesString, DefaultLocale and
    ''' CurrentLocale passed through unchanged. Returns the provider's integer.
    ''' </summary>
    Public Function AddAuthor(ByVal objAuthor_ As InfoAuthor, ByVal AllLocalesString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer

        Return DataProvider.Instance().AddAuthor_(objAuthor_.Type, objAuthor_.PortalID, objAuthor_.FirstName, objAuthor_.LastName, objAuthor_.Image, objAuthor_.Label, objAuthor_.Deleted, objAuthor_.AuthorBio, objAuthor_.Keywords, objAuthor_.HomepageTabID, objAuthor_.URLTitle, objAuthor_.HeaderTemplate, objAuthor_.ListTemplate, objAuthor_.DetailTabID, objAuthor_.DetailTemplate, objAuthor_.Title, objAuthor_.Blog, objAuthor_.RalroRioModuleID, objAuthor_.Locale, objAuthor_.SiblingID, objAuthor_.DisplayOrder, objAuthor_.UniversalAuthor, objAuthor_.IsArchive, AllLocalesString, DefaultLocale, CurrentLocale)

    End Function

    Public Function AddAuthor(ByVal objAuthor_ As InfoAuthor) As Integer

        ' Passes each listed InfoAuthor field by position. Adding a field means changing this
        ' call, the long overload and the provider signature together.
        Return DataProvider.Instance().AddAuthor_(objAuthor_.Type, objAuthor_.PortalID, objAuthor_.FirstName, objAuthor_.LastName, objAuthor_.Image, objAuthor_.Label, objAuthor_.Deleted, objAuthor_.AuthorBio, objAuthor_.Keywords, objAuthor_.HomepageTabID, objAuthor_.URLTitle, objAuthor_.HeaderTemplate, objAuthor_.ListTemplate, objAuthor_.DetailTabID, objAuthor_.DetailTemplate, objAuthor_.Title, objAuthor_.Blog, objAuthor_.RalroRioModuleID, objAuthor_.Locale, objAuthor_.SiblingID, objAuthor_.DisplayOrder, objAuthor_.UniversalAuthor, objAuthor_.IsArchive)

    End Function

    Public Sub UpdateAuthor(ByVal objAuthor_ As InfoAuthor)

        ' RalroRioModuleID is not passed, so an update cannot move an author to another module.
        ' All other listed fields are overwritten.
        DataProvider.Instance().UpdateAuthor_(objAuthor_.AuthorID, objAuthor_.Type, objAuthor_.PortalID, objAuthor_.FirstName, objAuthor_.LastName, objAuthor_.Image, objAuthor_.Label, objAuthor_.Deleted, objAuthor_.AuthorBio, objAuthor_.Keywords, objAuthor_.HomepageTabID, objAuthor_.URLTitle, objAuthor_.HeaderTemplate, objAuthor_.ListTemplate, objAuthor_.DetailTabID, objAuthor_.DetailTemplate, objAuthor_.Title, objAuthor_.Blog, objAuthor_.Locale, objAuthor_.SiblingID, objAuthor_.DisplayOrder, objAuthor_.UniversalAuthor, objAuthor_.IsArchive)

    End Sub

    Public Sub DeleteAuthor(ByVal AuthorID As Integer)

        ' Deletes by AuthorID alone; no portal is passed.
        DataProvider.Instance().DeleteAuthor_(AuthorID)

    End Sub

#End Region

#Region "All Languages"

    Public Sub AddAuthorsForNewLocales(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)

        ' Hands the whole NewLocaleString and the DefaultLocale to the provider in one call for
        ' the portal.
        DataProvider.Instance().AddAuthorsForNewLocales_(PortalID, NewLocaleString, DefaultLocale)

    End Sub

#End Region

#Region "ISelectData (interface)"

    ''' <summary>
    ''' Passes Deleted as False and leaves isadmin unused. CStr turns the single module ID into the
    ''' string GetAuthors takes, e.g. 12 becomes "12".
    ''' </summary>
    Public Function SelectData(ByVal PortalId As Integer, ByVal isadmin As Boolean, ByVal RalroRioModuleID As Integer, ByVal Locale As String) As Object Implements ISelectData.SelectData
        Return GetAuthors(PortalId, False, CStr(RalroRioModuleID), Locale)
    End Function

#End Region

#Region "SeInfo"


    Public Overrides Function GetSeInfoById(ByVal EntityID As Integer, ByVal PortalId As Integer) As InfoObjectBase
        ' Loads with Deleted set to False for the given portal and returns the InfoAuthor as the
        ' base type callers of ControllerBase expect.
        Dim Type = GetAuthor(EntityID, PortalId, False)
        Return Type
    End Function

    Public Overrides Sub UpdateSeInfo(ByVal EntityID As Integer, ByVal infoObject As InfoObjectBase)
        ' Writes the four Se fields together with HomepageTabID, DetailTabID and the header, list
        ' and detail templates in one provider call, reading them all from the base type.
        DataProvider.Instance().UpdateAuthorSeInfo(EntityID, infoObject.SeDescription, infoObject.SeKeywords, infoObject.SeUrlTitle, infoObject.SeTitle, infoObject.HomepageTabID, infoObject.HeaderTemplate, infoObject.ListTemplate, infoObject.DetailTabID, infoObject.DetailTemplate)
    End Sub

#End Region

End Class

End Namespace
