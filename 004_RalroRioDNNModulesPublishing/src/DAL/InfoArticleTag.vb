' Records one tag attached to one article, along with the tag's name and a count. It exposes the
' tag rather than the attachment through the IID and IText overrides of InfoObjectBase. The
' properties are plain field wrappers with no checks.
Namespace DAL

    Public Class InfoArticleTag
        Inherits InfoObjectBase

        Private _ID As Integer
        Private _ArticleID As Integer
        Private _TagID As Integer
        ''' <summary>
        ''' Backs both TagName and IText, so setting TagName changes IText too.
        ''' </summary>
        Private _Name As String
        Private _TagCount As Integer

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

        Public Property TagID() As Integer
            Get
                Return _TagID
            End Get
            Set(ByVal Value As Integer)
                _TagID = Value
            End Set
        End Property

        <NotExportable()> _
        Public Property TagName() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        <NotExportable()> _
        Public Property TagCount() As Integer
            Get
                Return _TagCount
            End Get
            Set(ByVal value As Integer)
                _TagCount = value
            End Set
        End Property

        ''' <summary>
        ''' Converts TagID, not ID, with CStr, so TagID 42 gives "42". Every attachment of the same
        ''' tag therefore shares one IID.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return CStr(_TagID)
            End Get
        End Property

        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _Name
            End Get
        End Property

    End Class

End Namespace
