' Thin data-access wrapper for the links between articles and categories. Each method passes its
' arguments straight to the shared DataProvider.Instance(), and the read methods turn the returned
' rows into CategoryInfo or ArticleAssignedCategoriesInfo objects through DotNetNuke's CBO mapper.
' No state is kept between calls.
Imports DotNetNuke.Common.Utilities
Public Class ArticleAssignedCategoriesController
    Public Sub AddDNNArticleCategories(ByVal obj As ArticleAssignedCategoriesInfo)
        With obj
            DataProvider.Instance().AddDNNArticleCategories(.CategoryID, .ArticleID)
        End With
    End Sub

    Public Sub Delete(ByVal CategoryID As Integer, ByVal ArticleID As Integer)
        DataProvider.Instance().DeleteDNNArticleCategories(CategoryID, ArticleID)
    End Sub

    Public Function GetArticleCategoriesByArticleID(ByVal ArticleID As Integer) As List(Of CategoryInfo)
        ' The rows come back as CategoryInfo objects, not as link objects, so callers get the
        ' category records assigned to the article.
        Return CBO.FillCollection(Of CategoryInfo)(DataProvider.Instance.GetDNNArticleCategoriesByArticleID(ArticleID))
    End Function


    Public Function GetArticleAssignedCategories(ByVal CategoryID As Integer, ByVal ArticleID As Integer) As ArticleAssignedCategoriesInfo
        Return CBO.FillObject(Of ArticleAssignedCategoriesInfo)(DataProvider.Instance().GetArticleAssignedCategories(CategoryID, ArticleID))
    End Function
    ''' <summary>
    ''' Reassigning is done entirely by the provider, which is given the source and target category
    ''' IDs in that order.
    ''' </summary>
    Public Sub MoveArticles(ByVal fromcategory As Integer, ByVal tocategory As Integer)
        DataProvider.Instance.MoveArticles(fromcategory, tocategory)
    End Sub
End Class
