' Data-access wrapper for per-user article ratings. The read methods map provider rows into
' ArticleUserRatingInfo, either as lists by article or by user, or as a single row for one article
' and user. AddDNNArticleFile, UpdateDNNArticleFile and DeleteDNNArticleFile write rating rows,
' not files, and each takes its values from the fields of the object passed in.
Imports DotNetNuke.Common.Utilities
Public Class ArticleUserRatingController
    Public Function GetArticleUserRatingByArticle(ByVal articleid As Integer) As List(Of ArticleUserRatingInfo)
        Return CBO.FillCollection(Of ArticleUserRatingInfo)(DataProvider.Instance().GetDNNArticleUserRatingByArticle(articleid))
    End Function


    Public Function GetArticleUserRatingByUser(ByVal userid As Integer) As List(Of ArticleUserRatingInfo)
        Return CBO.FillCollection(Of ArticleUserRatingInfo)(DataProvider.Instance().GetDNNArticleUserRatingByUser(userid))
    End Function

    Public Function GetArticleUserRating(ByVal articleid As Integer, ByVal userid As Integer) As ArticleUserRatingInfo
        ' Uses the non-generic CBO.FillObject, so the result comes back as Object and has to be
        ' cast to ArticleUserRatingInfo.
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleUserRating(articleid, userid), GetType(ArticleUserRatingInfo)), ArticleUserRatingInfo)
    End Function

    Public Sub AddDNNArticleFile(ByVal obj As ArticleUserRatingInfo)
        With obj
            DataProvider.Instance().AddDNNArticleUserRating(.ArticleID, .UserID, .Rating)
        End With
    End Sub

    Public Sub UpdateDNNArticleFile(ByVal obj As ArticleUserRatingInfo)
        With obj
            ' The update passes ItemID as well as the article, user and rating, so the object must
            ' hold the row key it was read with.
            DataProvider.Instance().UpdateDNNArticleUserRating(.ArticleID, .ItemID, .UserID, .Rating)
        End With
    End Sub

    Public Sub DeleteDNNArticleFile(ByVal obj As ArticleUserRatingInfo)
        With obj
            ' Only ItemID is sent, so the object's other fields do not matter for a delete.
            DataProvider.Instance().DeleteDNNArticleUserRating(.ItemID)
        End With
    End Sub
End Class
