' Wraps the data provider's invoice procedures, using CBO to turn the returned rows into
' InvoiceInfo objects, and builds an invoice from shopping cart items. CreateInvoiceFromCartItems
' first inserts the invoice header to get its id. It then inserts one invoice item per cart entry
' through InvoiceItemController, pricing each one with Utility.GetItemPrice. It also builds a
' short summary of titles for the caller through a ByRef argument.
Imports System
Imports System.Collections
Imports System.Data.SqlTypes

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Public Class InvoiceController

#Region "Read/Select"

    Public Shared Function GetInvoice(ByVal itemId As Integer) As InvoiceInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetInvoice(itemId), GetType(InvoiceInfo)), InvoiceInfo)
    End Function

    Public Shared Function ListInvoice(ByVal portalId As Integer, ByVal userid As Integer) As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListInvoice(portalId, userid), GetType(InvoiceInfo))
    End Function

#End Region

#Region "Add/Update"

    Public Shared Function AddInvoice(ByVal objInvoice As InvoiceInfo) As Integer
        ' Returns the id produced by the provider. The object's ItemId is not sent and is not set
        ' here, so callers must assign it themselves.
        Return DataProvider.Instance().AddInvoice(objInvoice.PortalId, objInvoice.UserId, objInvoice.Currency, objInvoice.CreatedDate, objInvoice.PaymentDate, objInvoice.PaidAmount, objInvoice.TransactionDetail, objInvoice.Finished)
    End Function

    Public Shared Sub UpdateInvoice(ByVal objInvoice As InvoiceInfo)
        DataProvider.Instance().UpdateInvoice(objInvoice.ItemId, objInvoice.PortalId, objInvoice.UserId, objInvoice.Currency, objInvoice.CreatedDate, objInvoice.PaymentDate, objInvoice.PaidAmount, objInvoice.TransactionDetail, objInvoice.Finished)
    End Sub

    Public Shared Sub FinishInvoice(ByVal itemId As Integer, ByVal paidAmount As Decimal, ByVal transactionDetail As String)
        ' Only the id, paid amount and transaction detail are passed. Which columns change is up
        ' to the provider call.
        DataProvider.Instance().FinishInvoice(itemId, paidAmount, transactionDetail)
    End Sub

#End Region

#Region "Delete"

    Public Shared Sub DeleteInvoice(ByVal itemId As Integer)
        DataProvider.Instance().DeleteInvoice(itemId)
    End Sub

#End Region

#Region "Create"
    ''' <summary>
    ''' Returns Nothing for a null or empty list and leaves summary unchanged. Otherwise summary is
    ''' reset and built from the titles of items whose insert succeeded.
    ''' </summary>
    Public Shared Function CreateInvoiceFromCartItems(ByVal cartItems As ArrayList, ByVal currency As String, ByRef summary As String) As InvoiceInfo
        If cartItems Is Nothing Then
            Return Nothing
        End If

        If cartItems.Count = 0 Then
            Return Nothing
        End If

        summary = ""
        ' Portal and user come only from the first cart item. The PortalId and UserId of later
        ' items are not checked.
        Dim objCartItem As CartItemInfo = CType(cartItems(0), CartItemInfo)
        Dim objInvoice As New InvoiceInfo
        objInvoice.CreatedDate = DateTime.Now
        ' PaymentDate, PaidAmount and TransactionDetail keep their default values when the header
        ' is inserted.
        objInvoice.Finished = False
        objInvoice.PortalId = objCartItem.PortalId
        objInvoice.UserId = objCartItem.UserId
        objInvoice.Currency = currency
        Dim invoiceId As Integer = InvoiceController.AddInvoice(objInvoice)
        objInvoice.ItemId = invoiceId
        ' A non-positive id means no header was created. The invoice is returned with that id and
        ' no items, so callers need to check ItemId.
        If invoiceId <= 0 Then
            Return objInvoice
        End If
        Dim i As Integer
        For i = 0 To cartItems.Count - 1
            objCartItem = CType(cartItems(i), CartItemInfo)
            Dim objInvoiceItem As New InvoiceItemInfo
            objInvoiceItem.DownloadId = objCartItem.DownloadId
            objInvoiceItem.InvoiceId = invoiceId
            objInvoiceItem.PhotoId = objCartItem.PhotoId
            ' The price is looked up per photo at creation time rather than taken from the cart
            ' item.
            objInvoiceItem.Price = Utility.GetItemPrice(objCartItem.PhotoId)
            ' An item whose insert returns zero or less is left out of the summary, and the loop
            ' goes on to the next item.
            If InvoiceItemController.AddInvoiceItem(objInvoiceItem) > 0 Then
                If summary = "" Then
                    summary = objCartItem.Title
                Else
                    ' Titles are added while the summary is under 100 characters, so the last
                    ' title can push it past 100. After that, "..." is added once. For example, a
                    ' 98-character summary plus ", " and a 10-character title becomes 110
                    ' characters, and the next item only adds "...".
                    If summary.Length < 100 Then
                        summary = summary & ", " & objCartItem.Title
                    ElseIf Not summary.EndsWith("...") Then
                        summary = summary & "..."
                    End If
                End If
            End If
        Next
        Return objInvoice
    End Function
#End Region
End Class
