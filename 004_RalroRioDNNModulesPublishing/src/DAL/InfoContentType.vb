' Holds one content type for a module and portal: its name, icon, parent, locale sibling, SEO
' text, templates, tabs and a video module ID. It inherits InfoObjectBase and overrides its
' identity, template, tab, video and Se members. An instance can be built empty, keeping the -1
' and False defaults, or as a field-by-field copy of another instance. The Se properties share
' fields with Description, Keywords, Title and URLTitle, so a write through either name changes
' both. The class is marked Serializable, so any field added must be of a serializable type.
Namespace DAL

    <Serializable()> _
    Public Class InfoContentType
        Inherits InfoObjectBase

        Private _ContentID As Integer
        Private _Name As String
        Private _IconFile As String
        ''' <summary>
        ''' ParentID and SiblingID start at -1 and IsSystemGenerated at False. The parameterless
        ''' constructor keeps these values, and the copy constructor overwrites them with the
        ''' source's.
        ''' </summary>
        Private _ParentID As Integer = -1
        Private _IsSystemGenerated As Boolean = False
        Private _RalroRioModuleID As Integer
        Private _PortalID As Integer
        Private _Locale As String
        Private _SiblingID As Integer = -1
        Private _URLTitle As String
        Private _Title As String
        Private _Description As String
        Private _Keywords As String
        Private _HomepageTabID As Integer
        Private _HeaderTemplate As String
        Private _ListTemplate As String
        Private _DetailTabID As Integer
        Private _DetailTemplate As String
        Private _VideoModuleID As Integer

        ''' <summary>
        ''' Leaves every field at its initializer or type default, for example ParentID -1,
        ''' ContentID 0 and Name Nothing.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Copies each of the nineteen fields from ContentType through its public properties, so
        ''' the new object starts equal to the source. After that, assigning a property on either
        ''' object does not change the other. Strings are shared as references, and since .NET
        ''' strings are immutable, neither side can change the other's text. A Nothing argument
        ''' raises NullReferenceException at the first read. Any field added to the class must also
        ''' be copied here, or copies will lose it.
        ''' </summary>
        Public Sub New(ByVal ContentType As InfoContentType)
            _ParentID = ContentType.ParentID
            _IsSystemGenerated = ContentType.IsSystemGenerated
            _ContentID = ContentType.ContentID
            _Name = ContentType.Name
            _IconFile = ContentType.IconFile
            _RalroRioModuleID = ContentType.RalroRioModuleID
            _PortalID = ContentType.PortalID
            _Locale = ContentType.Locale
            _SiblingID = ContentType.SiblingID
            _URLTitle = ContentType.URLTitle
            _Title = ContentType.Title
            _Description = ContentType.Description
            _Keywords = ContentType.Keywords
            _HomepageTabID = ContentType.HomepageTabID
            _HeaderTemplate = ContentType.HeaderTemplate
            _ListTemplate = ContentType.ListTemplate
            _DetailTabID = ContentType.DetailTabID
            _DetailTemplate = ContentType.DetailTemplate
            _VideoModuleID = ContentType.VideoModuleID
        End Sub

        Public Property ContentID() As Integer
            Get
                Return _ContentID
            End Get
            Set(ByVal Value As Integer)
                _ContentID = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads -1 on a new instance. SeParentId does not use it.
        ''' </summary>
        Public Property ParentID() As Integer
            Get
                Return _ParentID
            End Get
            Set(ByVal Value As Integer)
                _ParentID = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Public Property IconFile() As String
            Get
                Return _IconFile
            End Get
            Set(ByVal Value As String)
                _IconFile = Value
            End Set
        End Property

        ''' <summary>
        ''' Only stored; nothing in this class blocks edits when it is True.
        ''' </summary>
        Public Property IsSystemGenerated() As Boolean
            Get
                Return _IsSystemGenerated
            End Get
            Set(ByVal Value As Boolean)
                _IsSystemGenerated = Value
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

        Public Property PortalID() As Integer
            Get
                Return _PortalID
            End Get
            Set(ByVal Value As Integer)
                _PortalID = Value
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

        Public Property URLTitle() As String
            Get
                Return _URLTitle
            End Get
            Set(ByVal value As String)
                _URLTitle = value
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

        Public Overrides Property DetailTemplate() As String
            Get
                Return _DetailTemplate
            End Get
            Set(ByVal value As String)
                _DetailTemplate = value
            End Set
        End Property

        Public Overrides Property HomepageTabID() As Integer
            Get
                Return _HomepageTabID
            End Get
            Set(ByVal Value As Integer)
                _HomepageTabID = value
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

        ''' <summary>
        ''' Wraps this class's own field, which the copy constructor also carries over.
        ''' </summary>
        Public Overrides Property VideoModuleID() As Integer
            Get
                Return _VideoModuleID
            End Get
            Set(ByVal Value As Integer)
                _VideoModuleID = Value
            End Set
        End Property

        ''' <summary>
        ''' ContentID as text, so 3 gives "3". IText returns Name.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return _ContentID.ToString
            End Get
        End Property

        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _Name
            End Get
        End Property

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
        ''' Always -1, even when ParentID holds a real parent, unlike the category class, which
        ''' returns its ParentID.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property SeParentId() As Integer
            Get
                Return -1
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
        ''' The getter always returns True and the setter discards the value.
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
