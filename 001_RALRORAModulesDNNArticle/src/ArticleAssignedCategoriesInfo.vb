''' <summary>
''' Plain data holder for one article-to-category assignment, filled by CBO in
''' ArticleAssignedCategoriesController. AddDNNArticleCategories reads only its CategoryID and
''' ArticleID, so Itemid is carried but not used by that call.
''' </summary>
Public Class ArticleAssignedCategoriesInfo

#Region " Private Members "
    Private _ArticleID As Integer
    Private _Itemid As Integer
    Private _CategoryID As Integer

#End Region

#Region " Public Properties "

    Public Property ArticleID() As Integer
        Get
            Return _ArticleID
        End Get
        Set(ByVal Value As Integer)
            _ArticleID = Value
        End Set
    End Property

    Public Property Itemid() As Integer
        Get
            Return _Itemid
        End Get

        Set(ByVal value As Integer)
            _Itemid = value
        End Set
    End Property

    Public Property CategoryID() As Integer
        Get
            Return _CategoryID
        End Get
        Set(ByVal Value As Integer)
            _CategoryID = Value
        End Set
    End Property

#End Region
End Class
