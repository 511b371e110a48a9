''' -----------------------------------------------------------------------------
''' Project	 : RenteRen.UltraPhotoGallery
''' Class	 : InvoiceItemInfo
''' -----------------------------------------------------------------------------
''' <summary>
'''     An item in an invoice.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class InvoiceItemInfo

#Region " Private Members "
    ''' <summary>
    ''' Plain backing fields; properties store and return values unchanged with no range checks.
    ''' </summary>
    Private _itemId As Integer
    Private _invoiceId As Integer
    Private _photoId As Integer
    Private _downloadId As Integer
    Private _price As Decimal
    Private _downloadTimes As Integer
#End Region

#Region " Constructors "
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets every field through its property, in declaration order; no value is validated.
    ''' </summary>
    Public Sub New(ByVal itemId As Integer, ByVal invoiceId As Integer, ByVal photoId As Integer, ByVal downloadId As Integer, ByVal price As Decimal, ByVal downloadTimes As Integer)
        Me.ItemId = itemId
        Me.InvoiceId = invoiceId
        Me.PhotoId = photoId
        Me.DownloadId = downloadId
        Me.Price = price
        Me.DownloadTimes = downloadTimes
    End Sub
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

    Public Property InvoiceId() As Integer
        Get
            Return _invoiceId
        End Get
        Set(ByVal Value As Integer)
            _invoiceId = Value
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

    Public Property DownloadId() As Integer
        Get
            Return _downloadId
        End Get
        Set(ByVal Value As Integer)
            _downloadId = Value
        End Set
    End Property

    ''' <summary>
    ''' InvoiceInfo.Total adds these values together, but only when the invoice's cached total is
    ''' zero or below, so a later change here is not reflected once a positive total has been
    ''' cached.
    ''' </summary>
    Public Property Price() As Decimal
        Get
            Return _price
        End Get
        Set(ByVal Value As Decimal)
            _price = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; nothing in this class counts or limits downloads.
    ''' </summary>
    Public Property DownloadTimes() As Integer
        Get
            Return _downloadTimes
        End Get
        Set(ByVal Value As Integer)
            _downloadTimes = Value
        End Set
    End Property

#End Region

End Class
