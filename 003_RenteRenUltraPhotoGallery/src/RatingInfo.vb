''' <summary>
''' Holds one rating record: its own id, the rated photo's id, the rating value, and the user id and
''' IP address of whoever rated. Every member is a plain stored property with no checks. Any range
''' for Rating, and any rule linking UserId and UserIP, has to be kept by the code that fills and
''' saves these objects.
''' </summary>
Public Class RatingInfo

    Private _itemId As Integer
    Private _userId As Integer
    Private _userIP As String
    Private _photoId As Integer
    Private _rating As Integer

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Properties "

    Public Property ItemId() As Integer
        Get
            Return _itemId
        End Get
        Set(ByVal Value As Integer)
            _itemId = Value
        End Set
    End Property

    Public Property UserId() As Integer
        Get
            Return _userId
        End Get
        Set(ByVal Value As Integer)
            _userId = Value
        End Set
    End Property

    Public Property UserIP() As String
        Get
            Return _userIP
        End Get
        Set(ByVal Value As String)
            _userIP = Value
        End Set
    End Property

    Public Property PhotoId() As Integer
        Get
            Return _photoId
        End Get
        Set(ByVal Value As Integer)
            _photoId = Value
        End Set
    End Property

    Public Property Rating() As Integer
        Get
            Return _rating
        End Get
        Set(ByVal Value As Integer)
            _rating = Value
        End Set
    End Property

#End Region

End Class
