' Holds one link from an article to another article. It inherits InfoObjectBase and fills its IID
' and IText overrides from the linked article rather than from the link row. Every property reads
' and writes its own private field with no checks. Integers start at 0 and strings at Nothing
' until a caller sets them.
Namespace DAL

    Public Class InfoArticleRelatedArticle
        Inherits InfoObjectBase

        Private _ID As Integer
        Private _ArticleID As Integer
        Private _RelatedArticleID As Integer
        ''' <summary>
        ''' Read and written only through RelatedArticleTitle, which also feeds IText, so setting
        ''' the title changes IText as well.
        ''' </summary>
        Private _RelatedArticleTitle As String
        Private _RelationshipType As Integer
        Private _RalroRioModuleID As Integer
        Private _ContentTypeID As Integer
        Private _NonHtmlContent As String
        Private _NonHtmlContentOption As String

        Public Property ContentTypeID() As Integer
            Get
                Return _ContentTypeID
            End Get
            Set(ByVal value As Integer)
                _ContentTypeID = value
            End Set
        End Property
        Public Property NonHtmlContent() As String
            Get
                Return _NonHtmlContent
            End Get
            Set(ByVal value As String)
                _NonHtmlContent = value
            End Set
        End Property
        Public Property NonHtmlContentOption() As String
            Get
                Return _NonHtmlContentOption
            End Get
            Set(ByVal value As String)
                _NonHtmlContentOption = value
            End Set
        End Property
        Public Property RalroRioModuleID() As Integer
            Get
                Return _RalroRioModuleID
            End Get
            Set(ByVal value As Integer)
                _RalroRioModuleID = value
            End Set
        End Property
        ''' <summary>
        ''' ID identifies the link record itself and is separate from RelatedArticleID; IID does not
        ''' use it.
        ''' </summary>
        Public Property ID() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal Value As Integer)
                _ID = Value
            End Set
        End Property

        Public Property ArticleID() As Integer
            Get
                Return _ArticleID
            End Get
            Set(ByVal Value As Integer)
                _ArticleID = Value
            End Set
        End Property

        Public Property RelatedArticleID() As Integer
            Get
                Return _RelatedArticleID
            End Get
            Set(ByVal Value As Integer)
                _RelatedArticleID = Value
            End Set
        End Property

        <NotExportable()> _
        Public Property RelatedArticleTitle() As String
            Get
                Return _RelatedArticleTitle
            End Get
            Set(ByVal Value As String)
                _RelatedArticleTitle = Value
            End Set
        End Property

        Public Property RelationshipType() As Integer
            Get
                Return _RelationshipType
            End Get
            Set(ByVal Value As Integer)
                _RelationshipType = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the related article's ID, not the link's own ID, so two links to the same
        ''' article give the same IID. For example, RelatedArticleID 57 yields "57" whatever ID
        ''' holds.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return _RelatedArticleID.ToString
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored title as it is, so IText is Nothing when no title was set.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _RelatedArticleTitle
            End Get
        End Property

    End Class

End Namespace
