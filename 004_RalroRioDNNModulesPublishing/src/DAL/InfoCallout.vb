' Holds one callout tied to an article: a number, a type code, an enabled flag, a headline, body
' text and two free-form string parameters. Each property only stores and returns its own field,
' with no checks or defaults. Integers read 0, Enabled reads False and strings read Nothing until
' set. Unlike several classes beside it, it does not inherit InfoObjectBase and so has no IID or
' IText.
Namespace DAL

    Public Class InfoCallout

        Private _CalloutID As Integer
        Private _ArticleID As Integer
        ''' <summary>
        ''' CalloutNumber and CalloutType accept any Integer; nothing here enforces a range or
        ''' uniqueness per article.
        ''' </summary>
        Private _CalloutNumber As Integer
        Private _CalloutType As Integer
        Private _Enabled As Boolean
        Private _Headline As String
        Private _CalloutText As String
        ''' <summary>
        ''' Param1 and Param2 are stored as given; nothing in this class reads or interprets them.
        ''' </summary>
        Private _Param1 As String
        Private _Param2 As String

        Public Property CalloutID() As Integer
            Get
                Return _CalloutID
            End Get
            Set(ByVal Value As Integer)
                _CalloutID = Value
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

        Public Property CalloutNumber() As Integer
            Get
                Return _CalloutNumber
            End Get
            Set(ByVal Value As Integer)
                _CalloutNumber = Value
            End Set
        End Property

        Public Property CalloutType() As Integer
            Get
                Return _CalloutType
            End Get
            Set(ByVal Value As Integer)
                _CalloutType = Value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _Enabled
            End Get
            Set(ByVal Value As Boolean)
                _Enabled = Value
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

        Public Property CalloutText() As String
            Get
                Return _CalloutText
            End Get
            Set(ByVal Value As String)
                _CalloutText = Value
            End Set
        End Property

        Public Property Param1() As String
            Get
                Return _Param1
            End Get
            Set(ByVal Value As String)
                _Param1 = Value
            End Set
        End Property

        Public Property Param2() As String
            Get
                Return _Param2
            End Get
            Set(ByVal Value As String)
                _Param2 = Value
            End Set
        End Property

    End Class

End Namespace
