''' <summary>
''' Extends a photo record with purchase details: invoice id, photo id, actual price, currency,
''' payment date and download count. InvoiceNo formats the invoice id for display. A negative id
''' gives "". Otherwise the id is left-padded with zeros to five digits and the prefix is put in
''' front: prefix "INV-" with id 42 gives "INV-00042", and id 0 gives "INV-00000". Ids of five or
''' more digits are left unpadded, so 123456 gives "INV-123456".
''' </summary>
Public Class PurchasedItemInfo
    Inherits PhotoInfo

    Private _invoiceId As Integer
    Private _photoId As Integer
    Private _actualprice As Decimal
    Private _downloadTimes As Integer
    Private _currency As String
    Private _paymentDate As Date

    Public Property InvoiceId() As Integer
        Get
            Return _invoiceId
        End Get
        Set(ByVal Value As Integer)
            _invoiceId = Value
        End Set
    End Property

    Public ReadOnly Property InvoiceNo(ByVal prefix As String) As String
        Get
            If _invoiceId < 0 Then Return ""
            Dim result As String = _invoiceId.ToString
            If result.Length < 5 Then
                result = "000000".Substring(0, 5 - result.Length) + result
            End If
            Return prefix + result
        End Get
    End Property

    Public Property PhotoId() As Integer
        Get
            Return _photoId
        End Get
        Set(ByVal Value As Integer)
            _photoId = Value
        End Set
    End Property

    Public Property ActualPrice() As Decimal
        Get
            Return _actualprice
        End Get
        Set(ByVal value As Decimal)
            _actualprice = value
        End Set
    End Property

    Public Property DownloadTimes() As Integer
        Get
            Return _downloadTimes
        End Get
        Set(ByVal Value As Integer)
            _downloadTimes = Value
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

    Public Property PaymentDate() As Date
        Get
            Return _paymentDate
        End Get
        Set(ByVal Value As Date)
            _paymentDate = Value
        End Set
    End Property

End Class
