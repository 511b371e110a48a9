' Collects an article's related articles. The relationships of each kind the article enables are
' gathered into one list, and their related article IDs are joined into a comma-separated string.
' That string then filters an article query, together with the content type and module ID lists.
Imports System.Web.UI
Imports System
Imports System.Web
Imports System.Collections.Generic
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RalroRio.DNN.Modules.Publishing.DAL

Namespace BLL

Public Class BusinessRelatedContent

    Public Function getRelationshipsForArticle(ByVal oArticle As InfoArticle, ByVal portalid As Integer) As List(Of InfoArticleRelatedArticle)
        Dim relationshipsList As New List(Of InfoArticleRelatedArticle)

        ' Each enabled flag appends the relationships of its type, in one-way, bi-way, ad hoc
        ' order. With no flag set, the list is empty.
        If oArticle.DisplayRelatedArticlesType1 Then relationshipsList.AddRange((New ControllerArticleRelatedArticle).GetAllArticleRelatedArticlesByArticleID(oArticle.ArticleID, Common.RelatedArticleTypes.OneWay))
        If oArticle.DisplayRelatedArticlesType2 Then relationshipsList.AddRange((New ControllerArticleRelatedArticle).GetAllArticleRelatedArticlesByArticleID(oArticle.ArticleID, Common.RelatedArticleTypes.BiWay))
        If oArticle.DisplayRelatedArticlesType3 Then relationshipsList.AddRange((New ControllerArticleRelatedArticle).GetAllArticleRelatedArticlesByArticleID(oArticle.ArticleID, Common.RelatedArticleTypes.AdHoc))

        Return relationshipsList
    End Function

    Public Function GetRelatedContent(ByVal oArticle As InfoArticle, ByVal portalid As Integer, ByVal listOfContentTypeIDs As String, ByVal listOfRalroRioModuleIDs As String) As List(Of InfoArticle)
        Dim relatedArticlesList As List(Of InfoArticle)
        Dim relationshipsList As List(Of InfoArticleRelatedArticle) = getRelationshipsForArticle(oArticle, portalid)
        Dim listOfRelatedArticleIDs As String = ""

        For Each item As InfoArticleRelatedArticle In relationshipsList
            ' Example: related IDs 4 and 9 build "4,9,", which becomes "4,9" after TrimEnd. An ID
            ' related by more than one type appears more than once.
            listOfRelatedArticleIDs = listOfRelatedArticleIDs & item.RelatedArticleID.ToString & ","
        Next
        listOfRelatedArticleIDs = listOfRelatedArticleIDs.TrimEnd(",")

        ' Results are ordered by publish date, newest first, for the current culture.
        relatedArticlesList = (New ControllerArticle).GetArticlesWithFilters(False, portalid, ListSettingsOrderBy.PublishDate.ToString, "DESC", "", "", "", False, listOfRelatedArticleIDs, True, True, False, -1, False, listOfContentTypeIDs, listOfRalroRioModuleIDs, 1, GetCurrentCulture)

        Return relatedArticlesList
    End Function


End Class
End Namespace
