' Turns invoice item rows from the data provider into InvoiceItemInfo objects through CBO, and
' passes inserts and deletes on to the provider. Items are tied to an invoice by InvoiceId, which
' is how the list and by-invoice delete calls select them.
Imports System.Collections
Imports System.Data.SqlTypes

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Public Class InvoiceItemController

#Region "Read/Select"

    Public Shared Function GetInvoiceItem(ByVal itemId As Integer) As InvoiceItemInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetInvoiceItem(itemId), GetType(InvoiceItemInfo)), InvoiceItemInfo)
    End Function

    Public Shared Function ListInvoiceItem(ByVal invoiceId As Integer) As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListInvoiceItem(invoiceId), GetType(InvoiceItemInfo))
    End Function

#End Region

#Region "Add/Update"

    Public Shared Function AddInvoiceItem(ByVal objInvoiceItem As InvoiceItemInfo) As Integer
        ' Returns the provider's new id, and InvoiceController treats a value above zero as
        ' success. DownloadTimes is passed as it is set on the object; the invoice creation path
        ' never sets it.
        Return DataProvider.Instance().AddInvoiceItem(objInvoiceItem.InvoiceId, objInvoiceItem.PhotoId, objInvoiceItem.DownloadId, objInvoiceItem.Price, objInvoiceItem.DownloadTimes)
    End Function
#End Region

#Region "Delete"

    Public Shared Sub DeleteInvoiceItem(ByVal itemId As Integer)
        DataProvider.Instance().DeleteInvoiceItem(itemId)
    End Sub

    Public Shared Sub DeleteInvoiceItemByInvoiceId(ByVal invoiceId As Integer)
        ' Removes every item of one invoice, selected by the invoice id, whereas DeleteInvoiceItem
        ' takes the id of a single item.
        DataProvider.Instance().DeleteInvoiceItemByInvoiceId(invoiceId)
    End Sub
#End Region
End Class
