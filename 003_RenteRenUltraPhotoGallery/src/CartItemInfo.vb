''' -----------------------------------------------------------------------------
''' Project	 : RenteRen.UltraPhotoGallery
''' Class	 : CartItemInfo
''' -----------------------------------------------------------------------------
''' <summary>
''' Item in shopping cart.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CartItemInfo

#Region " Private Members "

    ''' <summary>
    ''' Plain backing fields with no validation; every property stores and returns its value
    ''' unchanged, so zero ids and Nothing strings pass through as given.
    ''' </summary>
    Private _itemId As Integer
    Private _portalId As Integer
    Private _userId As Integer
    Private _photoId As Integer
    Private _downloadId As Integer
    Private _tn As String
    Private _title As String
    Private _description As String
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


    Public Property PortalId() As Integer
        Get
            Return _portalId
        End Get
        Set(ByVal Value As Integer)
            _portalId = Value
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

    ''' <summary>
    ''' Together with DownloadId, this holds the same pair of ids that InvoiceItemInfo carries, so a
    ''' cart entry can be matched to an invoice item field for field.
    ''' </summary>
    Public Property PhotoId As Integer
        Get
            Return _photoId
        End Get
        Set(ByVal value As Integer)
            _photoId = value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made; zero stays zero.
    ''' </summary>
    Public Property DownloadId() As Integer
        Get
            Return _downloadId
        End Get
        Set(ByVal Value As Integer)
            _downloadId = Value
        End Set
    End Property

    Public Property Tn() As String
        Get
            Return _tn
        End Get
        Set(ByVal Value As String)
            _tn = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter takes Date, which in Visual Basic is the same type as DateTime, so no conversion
    ''' takes place.
    ''' </summary>
    Public Property CreatedDate() As DateTime
        Get
            Return _createdDate
        End Get
        Set(ByVal Value As Date)
            _createdDate = Value
        End Set
    End Property

#End Region

End Class
