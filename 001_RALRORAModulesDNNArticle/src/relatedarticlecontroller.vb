' Manages links between articles. Every add or delete here touches both directions, A to B and B
' to A, through two separate provider calls. The overloads that take an order field build SQL text
' joining on the related-article id and hand it to GetDNNArticlesBySQL. CheckOrderField validates
' the order clause before that text is built.
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Search
Imports System.Web
Imports DotNetNuke.Framework
Imports DotNetNuke.Services
Imports System.Xml.Serialization
Imports DotNetNuke.Security
Imports DNNArticle_JSON
Imports System.Text.RegularExpressions

Public Class RelatedArticleController
    ''' <summary>
    ''' Leaves ordering and filtering to the provider's stored query.
    ''' </summary>
    Public Function GetRelatedDNNArticles(ByVal ArticleID As Integer) As List(Of DNNArticleInfo)
        Return CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetRelatedArticles(ArticleID))
    End Function
    Public Function GetRelatedDNNArticles(ByVal ArticleID As Integer, ByVal OrderField As String) As List(Of DNNArticleInfo)
        Dim strSQL As String
        strSQL = "select *  " & _
        " from {objectQualifier}vw_RALRORA_DNNArticle inner join {objectQualifier}RALRORA_DNNArticleRelate on {objectQualifier}vw_RALRORA_DNNArticle.itemid={objectQualifier}RALRORA_DNNArticleRelate.rarticleid where  {objectQualifier}RALRORA_DNNArticleRelate.ArticleId = " & ArticleID.ToString & "order by " & CheckOrderField(OrderField)
        Return CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetDNNArticlesBySQL(strSQL))
    End Function
    ''' <summary>
    ''' Uses the same join but over the permission view, further filtered by category id.
    ''' </summary>
    Public Function GetRelatedDNNArticles(ByVal ArticleID As Integer, ByVal OrderField As String, ByVal categoryid As Integer) As List(Of DNNArticleInfo)

        Dim strSQL As String
        strSQL = "select *  " & _
        " from {objectQualifier}vw_RALRORA_DNNArticlePermission inner join {objectQualifier}RALRORA_DNNArticleRelate on {objectQualifier}vw_RALRORA_DNNArticlePermission.itemid={objectQualifier}RALRORA_DNNArticleRelate.rarticleid where  {objectQualifier}RALRORA_DNNArticleRelate.ArticleId = " & ArticleID.ToString & " and categoryid=" & categoryid.ToString & " order by " & CheckOrderField(OrderField)
        Return CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetDNNArticlesBySQL(strSQL))
    End Function
    ''' <summary>
    ''' Accepts only a comma-separated list of terms. Each term is made of letters, digits,
    ''' underscores, dots or brackets, optionally followed by () and asc or desc. For example,
    ''' "PublishDate desc, [Title]" passes, while Nothing, or text with a semicolon or a quote,
    ''' throws ArgumentException before any SQL is built.
    ''' </summary>
    Private Shared Function CheckOrderField(ByVal OrderField As String) As String
        Dim term As String = "\s*[\w\.\[\]]+(\(\))?(\s+(asc|desc))?\s*"
        If OrderField Is Nothing OrElse Not Regex.IsMatch(OrderField, "^" & term & "(," & term & ")*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid order field.", "OrderField")
        End If
        Return OrderField
    End Function
    ''' <summary>
    ''' Writes both rows, one per direction, so either article lists the other.
    ''' </summary>
    Public Sub AddRelatedArticle(ByVal ArticleID As Integer, ByVal RArticleID As Integer)
        DataProvider.Instance().AddRelatedArticle(ArticleID, RArticleID)
        DataProvider.Instance().AddRelatedArticle(RArticleID, ArticleID)
    End Sub
    ''' <summary>
    ''' Removes both directions, mirroring AddRelatedArticle.
    ''' </summary>
    Public Sub DeleteRelatedArticle(ByVal ArticleID As Integer, ByVal RArticleID As Integer)
        DataProvider.Instance().DeleteRelatedArticle(ArticleID, RArticleID)
        DataProvider.Instance().DeleteRelatedArticle(RArticleID, ArticleID)
    End Sub
End Class
