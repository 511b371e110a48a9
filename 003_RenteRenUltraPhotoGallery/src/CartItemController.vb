' Stores shopping-cart items per portal and user through the data provider and maps the result
' rows to CartItemInfo with CBO. Nothing is cached, so every call reaches the database.
Imports DotNetNuke
Imports System.Collections
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities


Public Class CartItemController

#Region "Public Methods"

        Public Function GetCartItem(ByVal itemId As Integer) As CartItemInfo
            Return CType(CBO.FillObject(DataProvider.Instance().GetCartItem(itemId), GetType(CartItemInfo)), CartItemInfo)
        End Function

    Public Function ListCartItem(ByVal portalId As Integer, ByVal userId As Integer) As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListCartItem(portalId, userId), GetType(CartItemInfo))
    End Function

    Public Function AddCartItem(ByVal objCartItem As CartItemInfo) As Integer
        ' Passes each field separately and returns the new item's id; CreatedDate comes from the
        ' caller's object rather than the current time.
        Return DataProvider.Instance().AddCartItem(objCartItem.PortalId, objCartItem.UserId, objCartItem.PhotoId, objCartItem.DownloadId, objCartItem.Tn, objCartItem.Title, objCartItem.Description, objCartItem.CreatedDate)
    End Function


    Public Sub DeleteCartItem(ByVal itemId As Integer)
        DataProvider.Instance().DeleteCartItem(itemId)
    End Sub

    ''' <summary>
    ''' Receives only a user id, without a portal id, unlike ListCartItem.
    ''' </summary>
    Public Sub EmptyCartItem(ByVal userId As Integer)
        DataProvider.Instance().EmptyCartItem(userId)
    End Sub

#End Region

End Class
