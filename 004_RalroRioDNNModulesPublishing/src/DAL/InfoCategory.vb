' Holds one category in a portal's category tree, with its SEO text, templates, home and detail
' tabs and an article count, inheriting InfoObjectBase and filling its identity, template, tab and
' Se overrides. The tree is described by ParentID, Level, Order and HasChild, which are stored
' exactly as given; nothing here computes one from another. The Se properties share fields with
' Description, Keywords, Title and URLTitle, so either name reads and writes the same value. The
' class is marked Serializable, so any field added must be of a serializable type.
Namespace DAL

    <Serializable()> _
    Public Class InfoCategory
        Inherits InfoObjectBase

        Private _CategoryID As Integer
        Private _PortalID As Integer
        Private _CategoryName As String
        ''' <summary>
        ''' Feeds SeParentId directly, while the author and content type classes return -1 there.
        ''' </summary>
        Private _ParentID As Integer
        Private _Level As Integer
        Private _IsDeleted As Boolean
        Private _Order As Integer
        Private _CategoryType As Integer
        Private _Description As String
        Private _Keywords As String
        Private _Image As String
        Private _HomepageTabID As Integer
        Private _NumberOfArticles As Integer
        Private _HeaderTemplate As String
        Private _URLTitle As String
        Private _ListTemplate As String
        Private _DetailTabID As Integer
        Private _DetailTemplate As String
        Private _Title As String
        ''' <summary>
        ''' Stored, not derived from any children, so it reads False until a caller sets it, even
        ''' when child categories exist.
        ''' </summary>
        Private _HasChild As Boolean = False
        Private _Locale As String
        ''' <summary>
        ''' Starts at -1 rather than 0; the other integer fields start at 0.
        ''' </summary>
        Private _SiblingID As Integer = -1

        Public Property HasChild() As Boolean
            Get
                Return _HasChild
            End Get
            Set(ByVal Value As Boolean)
                _HasChild = Value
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

        Public Property PortalID() As Integer
            Get
                Return _PortalID
            End Get
            Set(ByVal Value As Integer)
                _PortalID = Value
            End Set
        End Property

        Public Property CategoryName() As String
            Get
                Return _CategoryName
            End Get
            Set(ByVal Value As String)
                _CategoryName = Value
            End Set
        End Property

        Public Property CategoryType() As Integer
            Get
                Return _CategoryType
            End Get
            Set(ByVal Value As Integer)
                _CategoryType = Value
            End Set
        End Property

        ''' <summary>
        ''' CategoryID as text, so 7 gives "7". IText returns CategoryName, which is Nothing when
        ''' unset.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return _CategoryID.ToString
            End Get
        End Property

        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _CategoryName
            End Get
        End Property

        Public Property ParentID() As Integer
            Get
                Return _ParentID
            End Get
            Set(ByVal Value As Integer)
                _ParentID = Value
            End Set
        End Property

        ''' <summary>
        ''' Level takes any Integer; no check ties it to the depth implied by ParentID.
        ''' </summary>
        Public Property Level() As Integer
            Get
                Return _Level
            End Get
            Set(ByVal Value As Integer)
                _Level = Value
            End Set
        End Property

        Public Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(ByVal Value As Boolean)
                _IsDeleted = Value
            End Set
        End Property

        ''' <summary>
        ''' Kept as supplied; nothing in this class sorts by it.
        ''' </summary>
        Public Property Order() As Integer
            Get
                Return _Order
            End Get
            Set(ByVal Value As Integer)
                _Order = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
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

        Public Property Image() As String
            Get
                Return _Image
            End Get
            Set(ByVal Value As String)
                _Image = Value
            End Set
        End Property

        ''' <summary>
        ''' Stores into this object's own field. Since VB ignores case, value in the setter is the
        ''' Value parameter.
        ''' </summary>
        Public Overrides Property HomepageTabID() As Integer
            Get
                Return _HomepageTabID
            End Get
            Set(ByVal Value As Integer)
                _HomepageTabID = value
            End Set
        End Property

        ''' <summary>
        ''' The caller assigns this count; it is not counted from articles here.
        ''' </summary>
        <NotExportable()> _
        Public Property NumberOfArticles() As Integer
            Get
                Return _NumberOfArticles
            End Get
            Set(ByVal Value As Integer)
                _NumberOfArticles = Value
            End Set
        End Property

        Public Overrides Property HeaderTemplate() As String
            Get
                Return _HeaderTemplate
            End Get
            Set(ByVal value As String)
                _HeaderTemplate = value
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

        ''' <summary>
        ''' Shares _Description with Description, so setting either one changes both.
        ''' </summary>
        <NotExportable()> _
        Public Overrides Property SeDescription() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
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
        ''' Returns ParentID itself, so a category whose ParentID was never set reports 0.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property SeParentId() As Integer
            Get
                Return _ParentID
            End Get
        End Property

        <NotExportable()> _
        Public Overrides Property SeTitle() As String
            Get
                Return _Title
            End Get
            Set(ByVal Value As String)
                _Title = Value
            End Set
        End Property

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
        ''' The getter always returns True and the setter ignores its value.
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
