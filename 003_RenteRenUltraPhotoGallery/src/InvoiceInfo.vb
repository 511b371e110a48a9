''' -----------------------------------------------------------------------------
''' Project	 : RenteRen.UltraPhotoGallery
''' Class	 : InvoiceInfo
''' -----------------------------------------------------------------------------
''' <summary>
'''     The detail information in an invoice.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class InvoiceInfo

#Region " Private Members "
    Private _itemId As Integer
    Private _portalId As Integer
    Private _userId As Integer
    Private _currency As String
    Private _createdDate As DateTime
    Private _paymentDate As DateTime
    Private _paidAmount As Decimal
    Private _transactionDetail As String
    Private _finished As Boolean
    ''' <summary>
    ''' Cache for Total; it stays at zero until Total first sums the items.
    ''' </summary>
    Private _total As Decimal
    ''' <summary>
    ''' Left Nothing until Items is first read, which then loads and keeps the list.
    ''' </summary>
    Private _items As ArrayList
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Leaves every field at its default, so ItemId is 0 and Total will not load items until ItemId
    ''' is set above zero.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Assigns through the properties; Total and Items are not set here and are filled later on
    ''' demand.
    ''' </summary>
    Public Sub New(ByVal itemId As Integer, ByVal portalId As Integer, ByVal userId As Integer, ByVal currency As String, ByVal createdDate As DateTime, ByVal paymentDate As DateTime, ByVal paidAmount As Decimal, ByVal transactionDetail As String, ByVal finished As Boolean)
        Me.ItemId = itemId
        Me.PortalId = portalId
        Me.UserId = userId
        Me.Currency = currency
        Me.CreatedDate = createdDate
        Me.PaymentDate = paymentDate
        Me.PaidAmount = paidAmount
        Me.TransactionDetail = transactionDetail
        Me.Finished = finished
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

    Public Property Currency() As String
        Get
            Return _currency
        End Get
        Set(ByVal Value As String)
            _currency = Value
        End Set
    End Property

    Public Property CreatedDate() As DateTime
        Get
            Return _createdDate
        End Get
        Set(ByVal Value As Date)
            _createdDate = Value
        End Set
    End Property

    Public Property PaymentDate() As DateTime
        Get
            Return _paymentDate
        End Get
        Set(ByVal Value As Date)
            _paymentDate = Value
        End Set
    End Property

    Public Property PaidAmount() As Decimal
        Get
            Return _paidAmount
        End Get
        Set(ByVal Value As Decimal)
            _paidAmount = Value
        End Set
    End Property

    Public Property TransactionDetail() As String
        Get
            Return _transactionDetail
        End Get
        Set(ByVal Value As String)
            _transactionDetail = Value
        End Set
    End Property

    Public Property Finished() As Boolean
        Get
            Return _finished
        End Get
        Set(ByVal Value As Boolean)
            _finished = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed lazily: when the cached total is zero or below and ItemId is positive, each item's
    ''' Price is added to _total and the sum is kept. Items priced 2.50 and 4.00 give 6.50. While
    ''' the total stays at or below zero, the check runs again on every read.
    ''' </summary>
    Public ReadOnly Property Total() As Decimal
        Get
            ' The And here is not short-circuit, so both comparisons run, but neither has side
            ' effects.
            If _total <= 0 And _itemId > 0 Then
                With Items
                    For m As Integer = 0 To .Count - 1
                        ' Each list element must be an InvoiceItemInfo, or the cast throws.
                        _total += (CType(.Item(m), InvoiceItemInfo).Price)
                    Next
                End With
            End If
            Return _total
        End Get
    End Property

    ''' <summary>
    ''' Loaded once from InvoiceItemController.ListInvoiceItem using the current ItemId, then
    ''' cached; changing ItemId afterwards does not reload the list.
    ''' </summary>
    Public ReadOnly Property Items() As ArrayList
        Get
            If _items Is Nothing Then
                _items = InvoiceItemController.ListInvoiceItem(_itemId)
            End If
            Return _items
        End Get
    End Property

#End Region

End Class
