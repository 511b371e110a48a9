' Holds one link between an article and an author, with the author's display and routing fields,
' and exposes it through the InfoObjectBase overrides. The author's ID becomes the object's
' identity and the author's full name becomes its text. URLTitle and SeUrlTitle read and write the
' same field. Only ID, ArticleID, AuthorID and Type lack the NotExportable attribute.
Namespace DAL
#Region " InfoArticleAuthors Class "

Public Class InfoArticleAuthor
    Inherits InfoObjectBase


#Region " Private Members "
    ''' <summary>
    ''' Kept apart from _AuthorID: ArticleID and AuthorID name the two linked records, while this ID
    ''' is its own value.
    ''' </summary>
    Dim _ID As Integer
    Dim _ArticleID As Integer
    Dim _AuthorID As Integer
    Dim _FirstName As String
    Dim _LastName As String
    ''' <summary>
    ''' Backing store for both URLTitle and SeUrlTitle, so a write through either property is seen
    ''' by the other.
    ''' </summary>
    Dim _URLTitle As String
    Dim _HomepageTabID As Integer
    Dim _DetailTemplate As String
    Dim _Title As String
    Dim _Blog As String
    Dim _Type As Integer
#End Region

#Region " Public Properties "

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

    Public Property AuthorID() As Integer
        Get
            Return _AuthorID
        End Get
        Set(ByVal Value As Integer)
            _AuthorID = Value
        End Set
    End Property
    <NotExportable()> Public Property URLTitle() As String
        Get
            Return _URLTitle
        End Get
        Set(ByVal Value As String)
            _URLTitle = Value
        End Set
    End Property

    <NotExportable()> Public Overrides Property HomepageTabID() As Integer
        Get
            Return _HomepageTabID
        End Get
        Set(ByVal Value As Integer)
            _HomepageTabID = Value
        End Set
    End Property

    <NotExportable()> Public Overrides Property DetailTemplate() As String
        Get
            Return _DetailTemplate
        End Get
        Set(ByVal Value As String)
            _DetailTemplate = Value
        End Set
    End Property
    <NotExportable()> Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property
    <NotExportable()> Public Property Blog() As String
        Get
            Return _Blog
        End Get
        Set(ByVal Value As String)
            _Blog = Value
        End Set
    End Property
    <NotExportable()> Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            _FirstName = Value
        End Set
    End Property
    <NotExportable()> Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal Value As String)
            _LastName = Value
        End Set
    End Property
    ''' <summary>
    ''' Joins the two name fields with one space; the &amp; operator treats Nothing as empty, so
    ''' with both names unset this returns " " rather than Nothing.
    ''' </summary>
    <NotExportable()> Public ReadOnly Property AuthorName() As String
        Get
            Return _FirstName & " " & _LastName
        End Get
    End Property
    Public Property Type() As Integer
        Get
            Return _Type
        End Get
        Set(ByVal Value As Integer)
            _Type = Value
        End Set
    End Property

#End Region

#Region "IInfoObject"
    ''' <summary>
    ''' The Integer author ID is implicitly converted to String, so AuthorID 42 gives "42";
    ''' ArticleID plays no part, so two links to the same author share an IID.
    ''' </summary>
    <NotExportable()> Public Overrides ReadOnly Property IID() As String
        Get
            Return _AuthorID
        End Get
    End Property
    ''' <summary>
    ''' Delegates to AuthorName, so the object's text follows FirstName and LastName.
    ''' </summary>
    <NotExportable()> Public Overrides ReadOnly Property IText() As String
        Get
            Return AuthorName
        End Get
    End Property
#End Region

#Region "ISeObject"

    ''' <summary>
    ''' Shares _URLTitle with URLTitle.
    ''' </summary>
    <NotExportable()> Public Overrides Property SeUrlTitle() As String
        Get
            Return _URLTitle
        End Get
        Set(ByVal Value As String)
            _URLTitle = Value
        End Set
    End Property

#End Region


End Class

#End Region
End Namespace
