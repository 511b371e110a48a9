' Holds one reader comment on an article: the writer's user ID, name, email, IP address, city and
' country, plus the text, headline, publish date, approval flag and rating. Each property stores
' and returns its own field with no checks. The class does not inherit InfoObjectBase, so it has
' no IID or IText.
Namespace DAL

    Public Class InfoComment

        Private _CommentID As Integer
        Private _ArticleID As Integer
        ''' <summary>
        ''' UserID is independent of Name and Email; nothing here fills one from another, so each
        ''' must be set separately.
        ''' </summary>
        Private _UserID As Integer
        Private _Name As String
        Private _Email As String
        Private _Comment As String
        ''' <summary>
        ''' DateTime is a value type, so an unset PublishDate reads as DateTime.MinValue rather than
        ''' Nothing. A check for a missing date has to compare against that value.
        ''' </summary>
        Private _PublishDate As DateTime
        ''' <summary>
        ''' Any string is accepted here; no address format is checked when it is set.
        ''' </summary>
        Private _IPAddress As String
        ''' <summary>
        ''' Starts False, so a new comment reads as unapproved until set to True.
        ''' </summary>
        Private _Approved As Boolean
        ''' <summary>
        ''' Accepts any Integer, including negatives; no range is enforced here.
        ''' </summary>
        Private _Rating As Integer
        Private _City As String
        Private _Country As String
        Private _Headline As String

        Public Property CommentID() As Integer
            Get
                Return _CommentID
            End Get
            Set(ByVal Value As Integer)
                _CommentID = Value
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

        Public Property UserID() As Integer
            Get
                Return _UserID
            End Get
            Set(ByVal Value As Integer)
                _UserID = Value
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

        Public Property Email() As String
            Get
                Return _Email
            End Get
            Set(ByVal Value As String)
                _Email = Value
            End Set
        End Property

        Public Property Comment() As String
            Get
                Return _Comment
            End Get
            Set(ByVal Value As String)
                _Comment = Value
            End Set
        End Property

        Public Property PublishDate() As DateTime
            Get
                Return _PublishDate
            End Get
            Set(ByVal Value As DateTime)
                _PublishDate = Value
            End Set
        End Property

        Public Property IPAddress() As String
            Get
                Return _IPAddress
            End Get
            Set(ByVal Value As String)
                _IPAddress = Value
            End Set
        End Property

        Public Property Approved() As Boolean
            Get
                Return _Approved
            End Get
            Set(ByVal Value As Boolean)
                _Approved = Value
            End Set
        End Property

        Public Property Rating() As Integer
            Get
                Return _Rating
            End Get
            Set(ByVal Value As Integer)
                _Rating = Value
            End Set
        End Property

        Public Property City() As String
            Get
                Return _City
            End Get
            Set(ByVal Value As String)
                _City = Value
            End Set
        End Property

        Public Property Country() As String
            Get
                Return _Country
            End Get
            Set(ByVal Value As String)
                _Country = Value
            End Set
        End Property

        Public Property Headline() As String
            Get
                Return _Headline
            End Get
            Set(ByVal Value As String)
                _Headline = Value
            End Set
        End Property

    End Class

End Namespace
