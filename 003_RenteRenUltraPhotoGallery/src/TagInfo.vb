''' <summary>
''' Holds one tag: its own id, a module id, the tag text, and the creating user and time.
''' PhotoInfo's TagString setter builds these with only Tag filled, trimmed and at least two
''' characters long. PhotoInfo's Tags list, by contrast, is filled by TagController. Photos is a
''' plain Integer kept in its own region apart from the other fields, with no logic tying it to any
''' list of photos.
''' </summary>
Public Class TagInfo

    Private _itemId As Integer
    Private _moduleId As Integer
    Private _tag As String
    Private _createdByUser As Integer
    Private _createdByDate As DateTime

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

    Public Property ModuleId() As Integer
        Get
            Return _moduleId
        End Get
        Set(ByVal Value As Integer)
            _moduleId = Value
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return _tag
        End Get
        Set(ByVal Value As String)
            _tag = Value
        End Set
    End Property

    Public Property CreatedByUser() As Integer
        Get
            Return _createdByUser
        End Get
        Set(ByVal Value As Integer)
            _createdByUser = Value
        End Set
    End Property

    Public Property CreatedByDate() As DateTime
        Get
            Return _createdByDate
        End Get
        Set(ByVal Value As DateTime)
            _createdByDate = Value
        End Set
    End Property

#End Region

#Region " Promoted "

    Private _photos As Integer
    Public Property Photos() As Integer
        Get
            Return _photos
        End Get
        Set(ByVal value As Integer)
            _photos = value
        End Set
    End Property

#End Region

End Class
