' Hold the records that tie an article to a category and to an issue, each as a plain property bag
' built on InfoObjectBase. Values pass straight through getters and setters with no checks apart
' from the Level conversion, so zero, null and duplicate IDs are kept as given. Several pairs of
' properties share one field, so the members overridden from InfoObjectBase (IID, IText,
' SeParentId, SeUrlTitle) always reflect the same data as the named properties. Only the
' identifying keys lack the NotExportable mark.
Namespace DAL

    ''' <summary>
    ''' One article-to-category link, carrying the category's name, parent, level and page settings
    ''' alongside the link keys.
    ''' </summary>
    Public Class InfoArticleCategory : Inherits InfoObjectBase
#Region " Private Members "

        Private _ID As Integer
        Private _ArticleID As Integer
        Private _CategoryID As Integer
        Private _Name As String
        Private _CategoryType As Integer
        Private _URLTitle As String
        Private _HomepageTabID As Integer
        Private _DetailTemplate As String
        Private _Title As String
        Private _ParentID As Integer
        ''' <summary>
        ''' Kept as text although Level exposes it as an Integer; the conversion happens on each get
        ''' and set.
        ''' </summary>
        Private _Level As String

#End Region
#Region " Public Properties "

        ''' <summary>
        ''' ID, ArticleID and CategoryID are the only members of this class without the
        ''' NotExportable attribute.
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

        Public Property CategoryID() As Integer
            Get
                Return _CategoryID
            End Get
            Set(ByVal Value As Integer)
                _CategoryID = Value
            End Set
        End Property
        <NotExportable()> _
        Public Property ParentID() As Integer
            Get
                Return _ParentID
            End Get
            Set(ByVal Value As Integer)
                _ParentID = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes _Name, the same field that IText returns.
        ''' </summary>
        <NotExportable()> _
        Public Property CategoryName() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Shares _URLTitle with SeUrlTitle, so setting either one changes both.
        ''' </summary>
        <NotExportable()> _
        Public Property URLTitle() As String
            Get
                Return _URLTitle
            End Get
            Set(ByVal Value As String)
                _URLTitle = Value
            End Set
        End Property

        <NotExportable()> _
        Public Overrides Property HomepageTabID() As Integer
            Get
                Return _HomepageTabID
            End Get
            Set(ByVal Value As Integer)
                _HomepageTabID = Value
            End Set
        End Property

        <NotExportable()> _
        Public Overrides Property DetailTemplate() As String
            Get
                Return _DetailTemplate
            End Get
            Set(ByVal Value As String)
                _DetailTemplate = Value
            End Set
        End Property

        <NotExportable()> _
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal Value As String)
                _Title = Value
            End Set
        End Property

        ''' <summary>
        ''' Round-trips through _Level: setting 3 stores "3" and the getter turns it back into 3;
        ''' stored text that is not a number makes CInt throw on get.
        ''' </summary>
        <NotExportable()> _
        Public Property Level() As Integer
            Get
                Return CInt(_Level)
            End Get
            Set(ByVal Value As Integer)
                _Level = CStr(Value)
            End Set
        End Property

        <NotExportable()> _
        Public Property CategoryType() As Integer
            Get
                Return _CategoryType
            End Get
            Set(ByVal Value As Integer)
                _CategoryType = Value
            End Set
        End Property

        ''' <summary>
        ''' Gives the category key as text, so a CategoryID of 42 comes back as "42"; it uses
        ''' CategoryID, not the link's own ID.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return CType(_CategoryID, String)
            End Get
        End Property

        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>
        ''' Read-only override of the base member, returning the same _ParentID as ParentID.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property SeParentId() As Integer
            Get
                Return _ParentID
            End Get
        End Property

        ''' <summary>
        ''' Writable alias of URLTitle over the shared _URLTitle field.
        ''' </summary>
        <NotExportable()> _
        Public Overrides Property SeUrlTitle() As String
            Get
                Return _URLTitle
            End Get
            Set(ByVal Value As String)
                _URLTitle = Value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' One article-to-issue link, with the issue name for display; IID and IText give the issue key
    ''' and name in the same form as the category class.
    ''' </summary>
    Public Class InfoArticleIssue : Inherits InfoObjectBase
#Region " Private Members "

        Private _ID As Integer
        Private _ArticleID As Integer
        Private _IssueID As Integer
        Private _Name As String
        Private _PortalID As Integer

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

        Public Property IssueID() As Integer
            Get
                Return _IssueID
            End Get
            Set(ByVal Value As Integer)
                _IssueID = Value
            End Set
        End Property
        ''' <summary>
        ''' Also backs IText through the shared _Name field.
        ''' </summary>
        <NotExportable()> _
        Public Property IssueName() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Built from IssueID, not ID, so an IssueID of 7 yields "7".
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return CType(_IssueID, String)
            End Get
        End Property

        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _Name
            End Get
        End Property

#End Region

    End Class

End Namespace
