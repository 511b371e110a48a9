''' -----------------------------------------------------------------------------
''' Project	 : RenteRen.UltraPhotoGallery
''' Class	 : CommentInfo
''' -----------------------------------------------------------------------------
''' <summary>
'''     Public media comments
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CommentInfo

#Region " Private Members "

    ''' <summary>
    ''' Plain backing fields; every property stores and returns its value unchanged with no checks,
    ''' so Nothing or empty strings are kept exactly as given.
    ''' </summary>
    Private _itemId As Integer
    Private _photoId As Integer
    Private _userId As Integer
    ''' <summary>
    ''' Held as free text; no format of the address is checked here.
    ''' </summary>
    Private _userIP As String
    Private _userFullName As String
    Private _comment As String
    Private _email As String
    Private _createdDate As DateTime

#End Region

#Region " Public Properties "

    Public Property ItemId() As Integer
        Get
            Return _itemId
        End Get
        Set(ByVal Value As Integer)
            _itemId = Value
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

    ''' <summary>
    ''' Kept apart from UserFullName and Email, and nothing here keeps the three consistent with
    ''' each other.
    ''' </summary>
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

    Public Property UserFullName() As String
        Get
            Return _userFullName
        End Get
        Set(ByVal Value As String)
            _userFullName = Value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return _comment
        End Get
        Set(ByVal Value As String)
            _comment = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return _email
        End Get
        Set(ByVal Value As String)
            _email = Value
        End Set
    End Property

    ''' <summary>
    ''' If it is never assigned, it holds DateTime.MinValue.
    ''' </summary>
    Public Property CreatedDate() As DateTime
        Get
            Return _createdDate
        End Get
        Set(ByVal Value As DateTime)
            _createdDate = Value
        End Set
    End Property

#End Region

End Class
