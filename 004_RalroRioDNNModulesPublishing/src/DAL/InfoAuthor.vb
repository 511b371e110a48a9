' Holds an author's profile, display templates and routing tabs for one portal and module,
' inheriting InfoObjectBase and overriding its template, tab, identity and Se members. Most
' properties wrap one private field each with no checks. The Se properties reuse existing fields:
' SeDescription shares _AuthorBio, SeKeywords shares _Keywords, SeTitle shares _Title and
' SeUrlTitle shares _URLTitle, so writing through either name changes both. FullName and IText are
' computed from the two name fields on every read. The class is marked Serializable, so any field
' added must be of a serializable type.
Namespace DAL

    <Serializable()> _
    Public Class InfoAuthor
        Inherits InfoObjectBase

        Private _AuthorID As Integer
        Private _Type As Integer
        Private _PortalID As Integer
        Private _FirstName As String
        Private _LastName As String
        Private _Image As String
        Private _Label As String
        Private _Deleted As Boolean
        ''' <summary>
        ''' Backs both AuthorBio and SeDescription.
        ''' </summary>
        Private _AuthorBio As String
        Private _Keywords As String
        Private _HomepageTabID As Integer
        ''' <summary>
        ''' Not computed here: it holds whatever count the caller assigns through NumberOfArticles.
        ''' </summary>
        Private _NumberOfArticles As Integer
        Private _URLTitle As String
        Private _HeaderTemplate As String
        Private _ListTemplate As String
        Private _DetailTabID As Integer
        Private _DetailTemplate As String
        Private _Title As String
        Private _Blog As String
        Private _RalroRioModuleID As Integer
        Private _Locale As String
        ''' <summary>
        ''' These four initializers set the only non-default starting values: SiblingID -1 rather
        ''' than 0, and DisplayOrder 1. UniversalAuthor and IsArchive are set to False, which
        ''' Boolean fields hold anyway.
        ''' </summary>
        Private _SiblingID As Integer = -1
        Private _DisplayOrder As Integer = 1
        Private _UniversalAuthor As Boolean = False
        Private _IsArchive As Boolean = False

        Public Property AuthorID() As Integer
            Get
                Return _AuthorID
            End Get
            Set(ByVal Value As Integer)
                _AuthorID = Value
            End Set
        End Property

        Public Property Type() As Integer
            Get
                Return _Type
            End Get
            Set(ByVal Value As Integer)
                _Type = Value
            End Set
        End Property

        Public Property PortalID() As Integer
            Get
                Return _PortalID
            End Get
            Set(ByVal Value As Integer)
                _PortalID = Value
            End Set
        End Property

        Public Property FirstName() As String
            Get
                Return _FirstName
            End Get
            Set(ByVal Value As String)
                _FirstName = Value
            End Set
        End Property

        Public Property LastName() As String
            Get
                Return _LastName
            End Get
            Set(ByVal Value As String)
                _LastName = Value
            End Set
        End Property

        ''' <summary>
        ''' Joins the names with one space using &amp;, which treats Nothing as an empty string.
        ''' FirstName "Ann" with LastName unset gives "Ann ", and both unset give " ", so the result
        ''' is never Nothing.
        ''' </summary>
        <NotExportable()> _
        Public ReadOnly Property FullName() As String
            Get
                Return _FirstName & " " & _LastName
            End Get
        End Property

        Public Property Image() As String
            Get
                Return _Image
            End Get
            Set(ByVal Value As String)
                _Image = Value
            End Set
        End Property

        Public Property Label() As String
            Get
                Return _Label
            End Get
            Set(ByVal Value As String)
                _Label = Value
            End Set
        End Property

        Public Property Deleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal Value As Boolean)
                _Deleted = Value
            End Set
        End Property

        Public Property AuthorBio() As String
            Get
                Return _AuthorBio
            End Get
            Set(ByVal Value As String)
                _AuthorBio = Value
            End Set
        End Property

        Public Property Keywords() As String
            Get
                Return _Keywords
            End Get
            Set(ByVal Value As String)
                _Keywords = Value
            End Set
        End Property

        ''' <summary>
        ''' Stores the tab ID in this object's own field. VB names ignore case, so value in the
        ''' setter is the Value parameter.
        ''' </summary>
        Public Overrides Property HomepageTabID() As Integer
            Get
                Return _HomepageTabID
            End Get
            Set(ByVal Value As Integer)
                _HomepageTabID = value
            End Set
        End Property

        Public Property URLTitle() As String
            Get
                Return _URLTitle
            End Get
            Set(ByVal value As String)
                _URLTitle = value
            End Set
        End Property

        ''' <summary>
        ''' HeaderTemplate, ListTemplate, DetailTabID and DetailTemplate each wrap their own field
        ''' with no fallback. An unset template reads as Nothing and an unset tab as 0.
        ''' </summary>
        Public Overrides Property HeaderTemplate() As String
            Get
                Return _HeaderTemplate
            End Get
            Set(ByVal value As String)
                _HeaderTemplate = value
            End Set
        End Property

        Public Overrides Property ListTemplate() As String
            Get
                Return _ListTemplate
            End Get
            Set(ByVal value As String)
                _ListTemplate = value
            End Set
        End Property

        Public Overrides Property DetailTabID() As Integer
            Get
                Return _DetailTabID
            End Get
            Set(ByVal value As Integer)
                _DetailTabID = value
            End Set
        End Property

        Public Overrides Property DetailTemplate() As String
            Get
                Return _DetailTemplate
            End Get
            Set(ByVal value As String)
                _DetailTemplate = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal Value As String)
                _Title = Value
            End Set
        End Property

        Public Property Blog() As String
            Get
                Return _Blog
            End Get
            Set(ByVal Value As String)
                _Blog = Value
            End Set
        End Property

        Public Property RalroRioModuleID() As Integer
            Get
                Return _RalroRioModuleID
            End Get
            Set(ByVal Value As Integer)
                _RalroRioModuleID = Value
            End Set
        End Property

        Public Property Locale() As String
            Get
                Return _Locale
            End Get
            Set(ByVal Value As String)
                _Locale = Value
            End Set
        End Property

        Public Property SiblingID() As Integer
            Get
                Return _SiblingID
            End Get
            Set(ByVal value As Integer)
                _SiblingID = value
            End Set
        End Property

        Public Property DisplayOrder() As Integer
            Get
                Return _DisplayOrder
            End Get
            Set(ByVal Value As Integer)
                _DisplayOrder = Value
            End Set
        End Property

        Public Property UniversalAuthor() As Boolean
            Get
                Return _UniversalAuthor
            End Get
            Set(ByVal Value As Boolean)
                _UniversalAuthor = Value
            End Set
        End Property

        Public Property IsArchive() As Boolean
            Get
                Return _IsArchive
            End Get
            Set(ByVal Value As Boolean)
                _IsArchive = Value
            End Set
        End Property

        <NotExportable()> _
        Public Property NumberOfArticles() As Integer
            Get
                Return _NumberOfArticles
            End Get
            Set(ByVal Value As Integer)
                _NumberOfArticles = Value
            End Set
        End Property

        ''' <summary>
        ''' AuthorID as text; for example, AuthorID 12 gives "12".
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return _AuthorID.ToString
            End Get
        End Property

        ''' <summary>
        ''' Repeats the FullName formula instead of calling FullName, so a change to one must be
        ''' copied to the other to keep them equal.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _FirstName & " " & _LastName
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes _AuthorBio, so setting SeDescription overwrites AuthorBio.
        ''' </summary>
        <NotExportable()> _
        Public Overrides Property SeDescription() As String
            Get
                Return _AuthorBio
            End Get
            Set(ByVal Value As String)
                _AuthorBio = Value
            End Set
        End Property

        <NotExportable()> _
        Public Overrides Property SeKeywords() As String
            Get
                Return _Keywords
            End Get
            Set(ByVal Value As String)
                _Keywords = Value
            End Set
        End Property

        ''' <summary>
        ''' Always -1, whatever the fields hold.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property SeParentId() As Integer
            Get
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Shares _Title with Title.
        ''' </summary>
        <NotExportable()> _
        Public Overrides Property SeTitle() As String
            Get
                Return _Title
            End Get
            Set(ByVal Value As String)
                _Title = Value
            End Set
        End Property

        ''' <summary>
        ''' Shares _URLTitle with URLTitle.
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

        ''' <summary>
        ''' The getter always returns True and the setter discards its value, so assigning False has
        ''' no effect.
        ''' </summary>
        <NotExportable()> _
        Public Overrides Property SeModified() As Boolean
            Get
                Return True
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property

    End Class

End Namespace
