''' -----------------------------------------------------------------------------
''' Project	 : RenteRen.UltraPhotoGallery
''' Class	 : PhotoCalendarCellInfo
''' -----------------------------------------------------------------------------
''' <summary>
'''      a cell in calendar .
''' </summary>
''' -----------------------------------------------------------------------------
Public Class PhotoCalendarCellInfo
    ''' <summary>
    ''' Leaves Photos as Nothing, which PhotoCount reports as 0.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Keeps the caller's list object itself, not a copy, so later changes to that list show in
    ''' Photos and PhotoCount.
    ''' </summary>
    Public Sub New(ByVal photoDate As DateTime, ByVal photos As System.Collections.ArrayList)
        Me._photoDate = photoDate
        Me._photos = photos
    End Sub
#Region " Public Properties "
    Private _photoDate As DateTime
    Public Property PhotoDate() As DateTime
        Get
            Return _photoDate
        End Get
        Set(ByVal Value As DateTime)
            _photoDate = Value
        End Set
    End Property

    Private _photos As System.Collections.ArrayList
    Public Property Photos() As System.Collections.ArrayList
        Get
            Return _photos
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _photos = Value
        End Set
    End Property

    ''' <summary>
    ''' Treats a missing list as empty, so a Nothing list returns 0 instead of throwing.
    ''' </summary>
    Public ReadOnly Property PhotoCount() As Integer
        Get
            If Photos Is Nothing Then Return 0
            Return Photos.Count
        End Get
    End Property

    ''' <summary>
    ''' Not set by either constructor, so it stays Nothing until assigned.
    ''' </summary>
    Private _cellText As String
    Public Property CellText() As String
        Get
            Return _cellText
        End Get
        Set(ByVal value As String)
            _cellText = value
        End Set
    End Property
#End Region

End Class
