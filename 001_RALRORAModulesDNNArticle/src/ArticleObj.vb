''' <summary>
''' Groups one article with its related data: the DNNArticleInfo record, integer ID arrays for
''' related articles, categories and tags, and lists of attached files and pages. Every property is
''' a plain get/set with no checks, and each field stays Nothing until it is assigned. Arrays and
''' lists are reference types, so a getter hands out the same instance it holds, and a caller that
''' changes it changes this object's contents too.
''' </summary>
Public Class ArticleObj
    Private _Article As DNNArticleInfo
    Private _RelatedArticles() As Integer
    Private _Categories() As Integer
    Private _tags() As Integer
    Private _AttachedFiles As List(Of DNNArticleFileInfo)
    Private _ArticlePages As List(Of DNNArticlePageInfo)
    Public Property Article() As DNNArticleInfo
        Get
            Return _Article

        End Get
        Set(ByVal value As DNNArticleInfo)
            _Article = value
        End Set
    End Property

    Public Property RelatedArticles() As Integer()
        Get
            Return _RelatedArticles
        End Get
        Set(ByVal value As Integer())
            _RelatedArticles = value
        End Set
    End Property
    Public Property Categories() As Integer()
        Get
            Return _Categories
        End Get
        Set(ByVal value As Integer())
            _Categories = value
        End Set
    End Property
    Public Property Tags() As Integer()
        Get
            Return _tags
        End Get
        Set(ByVal value As Integer())
            _tags = value
        End Set
    End Property

    Public Property AttachedFiles() As List(Of DNNArticleFileInfo)
        Get
            Return _AttachedFiles
        End Get
        Set(ByVal value As List(Of DNNArticleFileInfo))
            _AttachedFiles = value
        End Set
    End Property

    Public Property ArticlePages() As List(Of DNNArticlePageInfo)
        Get
            Return _ArticlePages
        End Get
        Set(ByVal value As List(Of DNNArticlePageInfo))
            _ArticlePages = value
        End Set
    End Property
End Class
