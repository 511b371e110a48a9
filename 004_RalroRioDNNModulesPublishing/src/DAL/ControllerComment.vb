' Passes an article ID straight to the shared DataProvider to count its comments, with no caching.
Namespace DAL
    Public Class ControllerComment
        Public Function GetCommentCountForArticle(ByVal ArticleID As Integer) As Integer
            Return DataProvider.Instance().GetCommentCountForArticle(ArticleID)
        End Function

    End Class
End Namespace
