Imports DotNetNuke.Common.Utilities
Imports Microsoft.ApplicationBlocks.Data

Namespace Data

    ''' <summary>
    ''' The gallery's data provider for the site database (the DNN "data" provider SqlDataProvider): each
    ''' member calls the stored procedure Renteren_upg_&lt;member&gt; with its arguments in order; a
    ''' second overload of a name calls the procedure named in its line. The procedures and tables are
    ''' made by 04.00.00.SqlDataProvider. An empty date (Date.MinValue) is sent as NULL.
    ''' </summary>
    Public Class SqlDataProvider
        Inherits DataProvider

        ''' <summary>
        ''' Every procedure name this class calls starts with this text, which is joined after the
        ''' database owner and object qualifier in _prefix.
        ''' </summary>
        Private Const ModuleQualifier As String = "Renteren_upg_"
        Private ReadOnly _connectionString As String = Config.GetConnectionString()
        ''' <summary>
        ''' Built once per instance from the site's configuration; with owner "dbo." and qualifier
        ''' "dnn_", the call Reader("GetAlbum", 5) runs dbo.dnn_Renteren_upg_GetAlbum.
        ''' </summary>
        Private ReadOnly _prefix As String = Config.GetDataBaseOwner() & Config.GetObjectQualifer() & ModuleQualifier

        ''' <summary>
        ''' SqlHelper looks up the stored procedure's parameters and matches the values to them by
        ''' position, so each caller must pass values in the procedure's order and count; with no
        ''' values the procedure runs without parameters. The returned reader keeps its connection
        ''' open until the caller closes the reader.
        ''' </summary>
        Private Function Reader(ByVal name As String, ByVal ParamArray values As Object()) As IDataReader
            Return SqlHelper.ExecuteReader(_connectionString, _prefix & name, values)
        End Function

        ''' <summary>
        ''' Runs the procedure only for its side effects, so any rows it returns are dropped. Values
        ''' are matched by position, the same way as in Reader.
        ''' </summary>
        Private Sub Execute(ByVal name As String, ByVal ParamArray values As Object())
            SqlHelper.ExecuteNonQuery(_connectionString, _prefix & name, values)
        End Sub

        ''' <summary>
        ''' Reads the first column of the first row. No row gives Nothing, which Convert.ToInt32
        ''' turns into 0, while a NULL in that cell makes Convert.ToInt32 throw. Callers use the
        ''' result as a new item id or compare it with zero for a yes/no answer.
        ''' </summary>
        Private Function Scalar(ByVal name As String, ByVal ParamArray values As Object()) As Integer
            Return Convert.ToInt32(SqlHelper.ExecuteScalar(_connectionString, _prefix & name, values))
        End Function

        ''' <summary>
        ''' Null.GetNull compares the date with DNN's null date and returns DBNull.Value on a match,
        ''' otherwise the date itself; every date argument in this class passes through here.
        ''' </summary>
        Private Shared Function [Date](ByVal value As Date) As Object
            Return Null.GetNull(value, DBNull.Value)
        End Function

#Region " Album "
        ''' <summary>
        ''' Sets the order of the 28 album values shared by AddAlbum and UpdateAlbum. Adding,
        ''' removing or reordering an entry here must be matched in both procedures, or values land
        ''' in the wrong parameters.
        ''' </summary>
        Private Shared Function AlbumValues(ByVal a As AlbumInfo) As Object()
            Return New Object() {a.PortalId, a.ModuleId, a.ParentId, a.ServerPath, a.Title, a.Description, a.Audio, a.AudioCaption, a.Logo, _
                a.TnWidth, a.TnHeight, [Date](a.CreatedDate), [Date](a.LastModifiedDate), a.CreatedByUser, a.Owner, a.SortOrder, _
                a.ComposeRoles, a.ModerationRoles, a.ViewRoles, a.ApprovalRoles, a.MaxPhotoWidth, a.MaxPhotoHeight, a.NeedApproval, _
                a.RssUrl, a.ManagedFolder, a.AWS_Bucket, a.AWS_AudioKey, a.AWS_LogoKey}
        End Function

        Public Overrides Function AddAlbum(ByVal album As AlbumInfo) As Integer
            ' The array from AlbumValues is passed as the ParamArray itself rather than wrapped as
            ' one element, so the procedure receives 28 separate values. The scalar it returns is
            ' taken as the new album's id.
            Return Scalar("AddAlbum", AlbumValues(album))
        End Function
        Public Overrides Function GetAlbum(ByVal itemId As Integer) As IDataReader
            Return Reader("GetAlbum", itemId)
        End Function
        Public Overrides Function GetFirstAlbum(ByVal moduleId As Integer) As IDataReader
            Return Reader("GetFirstAlbum", moduleId)
        End Function
        Public Overrides Sub UpdateAlbum(ByVal album As AlbumInfo)
            ' The values are copied into an ArrayList so that the item id can be put in front of
            ' the shared album values.
            Dim values As New ArrayList(AlbumValues(album))
            ' The UpdateAlbum procedure takes ItemId as its first parameter, followed by the same
            ' 28 values as AddAlbum, 29 in all.
            values.Insert(0, album.ItemId)
            Execute("UpdateAlbum", values.ToArray())
        End Sub
        Public Overrides Function ListAlbum(ByVal moduleId As Integer, ByVal parentId As Integer) As IDataReader
            Return Reader("ListAlbum", moduleId, parentId)
        End Function
        ''' <summary>Procedure ListAlbumTop.</summary>
        Public Overrides Function ListAlbum(ByVal moduleId As Integer, ByVal max As Integer, ByVal sortBy As String) As IDataReader
            ' Shares its name with the two-argument ListAlbum but runs a different procedure; VB
            ' picks the overload by its arguments, so a call with moduleId, max and sortBy reaches
            ' ListAlbumTop.
            Return Reader("ListAlbumTop", moduleId, max, sortBy)
        End Function
        Public Overrides Function ListAlbumByUser(ByVal moduleId As Integer, ByVal parentId As Integer, ByVal userId As Integer) As IDataReader
            Return Reader("ListAlbumByUser", moduleId, parentId, userId)
        End Function
        Public Overrides Function ListAlbumByUserWork(ByVal moduleId As Integer, ByVal userId As Integer) As IDataReader
            Return Reader("ListAlbumByUserWork", moduleId, userId)
        End Function
        Public Overrides Function ListAlbumByPortal(ByVal portalId As Integer) As IDataReader
            Return Reader("ListAlbumByPortal", portalId)
        End Function
        Public Overrides Function ListTransferableAlbum(ByVal maxItems As Integer) As IDataReader
            Return Reader("ListTransferableAlbum", maxItems)
        End Function
        Public Overrides Sub DeleteAlbum(ByVal itemId As Integer)
            Execute("DeleteAlbum", itemId)
        End Sub
        Public Overrides Function IsAlbumOwner(ByVal moduleId As Integer, ByVal userId As Integer) As Boolean
            ' Any positive count from the procedure gives True; zero, or no row (which Scalar
            ' turns into 0), gives False.
            Return Scalar("IsAlbumOwner", moduleId, userId) > 0
        End Function
#End Region

#Region " Photo "
        Private Shared Function PhotoValues(ByVal p As PhotoInfo) As Object()
            ' Sets the order of the 31 item values shared by AddPhoto and UpdatePhoto. The four
            ' dates (created, modified, taken and resource created) go through [Date], so an unset
            ' one reaches the procedure as NULL.
            Return New Object() {p.AlbumId, p.Title, p.Description, p.Link, p.Src, p.Approved, p.CreatedByUser, [Date](p.CreatedDate), [Date](p.LastModifiedDate), _
                p.SortOrder, p.TnWidth, p.TnHeight, [Date](p.TakenDate), p.TnSrc, p.GPSLatitude, p.GPSLongitude, p.MediaType, p.MediaWidth, p.MediaHeight, _
                p.HtmlContent, p.ResName, p.ResSize, p.ResOriginalName, p.ResContentType, p.ResPrice, [Date](p.ResCreatedDate), p.ResDownloads, _
                p.AWS_ResKey, p.AWS_Bucket, p.AWS_PhotoKey, p.AWS_ThumbKey}
        End Function

        Public Overrides Function AddPhoto(ByVal photo As PhotoInfo) As Integer
            ' Returns the scalar from the procedure, as converted by Scalar, as the new item's id.
            Return Scalar("AddPhoto", PhotoValues(photo))
        End Function
        Public Overrides Sub UpdatePhoto(ByVal photo As PhotoInfo)
            Dim values As New ArrayList(PhotoValues(photo))
            ' Puts ItemId first, so the UpdatePhoto procedure receives 32 values: the id, then the
            ' PhotoValues list in its order.
            values.Insert(0, photo.ItemId)
            Execute("UpdatePhoto", values.ToArray())
        End Sub
        Public Overrides Sub UpdatePhotoGPS(ByVal photo As PhotoInfo)
            ' Sends only the id and the two coordinates, so a caller can store a position without
            ' building the full value list that UpdatePhoto needs.
            Execute("UpdatePhotoGPS", photo.ItemId, photo.GPSLatitude, photo.GPSLongitude)
        End Sub
        Public Overrides Function ListPhoto(ByVal albumId As Integer, ByVal status As Integer, ByVal mediaType As Integer, ByVal directFileOnly As Boolean) As IDataReader
            Return Reader("ListPhoto", albumId, status, mediaType, directFileOnly)
        End Function
        ''' <summary>Procedure ListPhotoTop.</summary>
        Public Overrides Function ListPhoto(ByVal moduleId As Integer, ByVal albumId As Integer, ByVal max As Integer, ByVal sortBy As String, ByVal mediaType As Integer) As IDataReader
            ' The five-argument overload runs ListPhotoTop, while the four-argument ListPhoto
            ' above runs ListPhoto. The chosen procedure depends on which overload the caller's
            ' arguments match.
            Return Reader("ListPhotoTop", moduleId, albumId, max, sortBy, mediaType)
        End Function
        Public Overrides Function ListAllPhoto(ByVal moduleId As Integer, ByVal userId As Integer, ByVal status As Integer) As IDataReader
            Return Reader("ListAllPhoto", moduleId, userId, status)
        End Function
        Public Overrides Function ListPhotoByDownloadId(ByVal albumId As Integer, ByVal downloadId As Integer) As IDataReader
            Return Reader("ListPhotoByDownloadId", albumId, downloadId)
        End Function
        ''' <summary>Procedure ListPhotoByUserIdInModule.</summary>
        Public Overrides Function ListPhotoByUserId(ByVal moduleId As Integer, ByVal userId As Integer, ByVal mediaType As Integer) As IDataReader
            ' The three-argument overload runs ListPhotoByUserIdInModule, keyed by module, while
            ' the five-argument overload below runs ListPhotoByUserId, keyed by album.
            Return Reader("ListPhotoByUserIdInModule", moduleId, userId, mediaType)
        End Function
        Public Overrides Function ListPhotoByUserId(ByVal albumId As Integer, ByVal userId As Integer, ByVal status As Integer, ByVal mediaType As Integer, ByVal directFileOnly As Boolean) As IDataReader
            Return Reader("ListPhotoByUserId", albumId, userId, status, mediaType, directFileOnly)
        End Function
        Public Overrides Sub ApprovePhoto(ByVal itemId As Integer)
            Execute("ApprovePhoto", itemId)
        End Sub
        Public Overrides Function GetPhoto(ByVal itemId As Integer) As IDataReader
            Return Reader("GetPhoto", itemId)
        End Function
        Public Overrides Function ListApprovedPhoto(ByVal albumId As Integer, ByVal createdByUser As Integer) As IDataReader
            Return Reader("ListApprovedPhoto", albumId, createdByUser)
        End Function
        Public Overrides Function ListTransferablePhoto(ByVal maxItems As Integer) As IDataReader
            Return Reader("ListTransferablePhoto", maxItems)
        End Function
        Public Overrides Function ListPhotoByModuleId(ByVal moduleId As Integer, ByVal portalId As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal useTakendate As Boolean, ByVal mediaType As Integer) As IDataReader
            ' A caller with no start or end bound passes Date.MinValue, which [Date] turns into
            ' NULL; useTakendate and mediaType are passed through unchanged after the dates.
            Return Reader("ListPhotoByModuleId", moduleId, portalId, [Date](startDate), [Date](endDate), useTakendate, mediaType)
        End Function
        Public Overrides Function ListPhotoByTagId(ByVal tagId As Integer) As IDataReader
            Return Reader("ListPhotoByTagId", tagId)
        End Function
        Public Overrides Function ListPhotoByTag(ByVal tag As String) As IDataReader
            Return Reader("ListPhotoByTag", tag)
        End Function
        Public Overrides Function ListTopX(ByVal moduleId As Integer, ByVal x As Integer) As IDataReader
            Return Reader("ListTopX", moduleId, x)
        End Function
        Public Overrides Function Search(ByVal portalId As Integer, ByVal keyword As String, ByVal wordMode As Boolean, ByVal searchInGallery As Integer) As IDataReader
            ' The four values reach the procedure in this order: portal, keyword, wordMode,
            ' searchInGallery.
            Return Reader("Search", portalId, keyword, wordMode, searchInGallery)
        End Function
        Public Overrides Function ListPhotoCalendarByUserId(ByVal userId As Integer, ByVal moduleId As Integer) As IDataReader
            Return Reader("ListPhotoCalendarByUserId", userId, moduleId)
        End Function
        Public Overrides Sub DeletePhoto(ByVal itemId As Integer)
            Execute("DeletePhoto", itemId)
        End Sub
        Public Overrides Sub TransferPhoto(ByVal itemId As Integer, ByVal albumId As Integer)
            ' The item id comes first and the target album id second.
            Execute("TransferPhoto", itemId, albumId)
        End Sub
        Public Overrides Function ListPurchasedItems(ByVal userId As Integer) As IDataReader
            Return Reader("ListPurchasedItems", userId)
        End Function
        Public Overrides Function IsUserPurchased(ByVal photoId As Integer, ByVal userId As Integer) As Boolean
            ' True when the procedure reports at least one match for this item and user.
            Return Scalar("IsUserPurchased", photoId, userId) > 0
        End Function
#End Region

#Region " Comment and rating "
        ''' <summary>Procedure ListCommentTop.</summary>
        Public Overrides Function ListComment(ByVal moduleId As Integer, ByVal albumId As Integer, ByVal max As Integer, ByVal sortBy As String) As IDataReader
            ' Runs ListCommentTop, while the one-argument ListComment below runs ListComment;
            ' which one a call reaches depends on its number of arguments.
            Return Reader("ListCommentTop", moduleId, albumId, max, sortBy)
        End Function
        Public Overrides Function GetComment(ByVal itemId As Integer) As IDataReader
            Return Reader("GetComment", itemId)
        End Function
        Public Overrides Function ListComment(ByVal videoId As Integer) As IDataReader
            Return Reader("ListComment", videoId)
        End Function
        Public Overrides Function AddComment(ByVal photoId As Integer, ByVal userId As Integer, ByVal userIP As String, ByVal userFullName As String, ByVal comment As String, ByVal email As String, ByVal createdDate As Date) As Integer
            ' The created date goes through [Date], and the returned scalar is taken as the new
            ' comment's id.
            Return Scalar("AddComment", photoId, userId, userIP, userFullName, comment, email, [Date](createdDate))
        End Function
        Public Overrides Sub DeleteComment(ByVal itemId As Integer)
            Execute("DeleteComment", itemId)
        End Sub
        Public Overrides Function AddRating(ByVal userId As Integer, ByVal userIP As String, ByVal photoId As Integer, ByVal rating As Integer) As Integer
            ' The arguments are in the order user, IP, item, rating, which differs from
            ' IsDuplicatedRating's order of item, user, IP; keep each call matched to its own
            ' procedure.
            Return Scalar("AddRating", userId, userIP, photoId, rating)
        End Function
        Public Overrides Function IsDuplicatedRating(ByVal photoId As Integer, ByVal userId As Integer, ByVal userIP As String) As Boolean
            ' Any positive count from the procedure for these three values gives True.
            Return Scalar("IsDuplicatedRating", photoId, userId, userIP) > 0
        End Function
#End Region

#Region " Tag "
        Public Overrides Function ListTag(ByVal moduleId As Integer, ByVal max As Integer, ByVal sortBy As String) As IDataReader
            Return Reader("ListTag", moduleId, max, sortBy)
        End Function
        Public Overrides Function GetTag(ByVal itemId As Integer) As IDataReader
            Return Reader("GetTag", itemId)
        End Function
        ''' <summary>Procedure ListTagByPhoto.</summary>
        Public Overrides Function ListTag(ByVal photoId As Integer) As IDataReader
            ' The one-argument ListTag runs ListTagByPhoto, while the three-argument ListTag above
            ' runs the ListTag procedure.
            Return Reader("ListTagByPhoto", photoId)
        End Function
        Public Overrides Function AddTag(ByVal moduleId As Integer, ByVal tag As String, ByVal createdDate As Integer) As Integer
            Return Scalar("AddTag", moduleId, tag, createdDate)
        End Function
        Public Overrides Sub EnsureTag(ByVal photoId As Integer, ByVal userId As Integer, ByVal tags As String)
            ' The tags string is sent whole, as a single value, in one call.
            Execute("EnsureTag", photoId, userId, tags)
        End Sub
        Public Overrides Sub DeleteTag(ByVal itemId As Integer)
            Execute("DeleteTag", itemId)
        End Sub
#End Region

#Region " Invoice, invoice item and cart "
        Public Overrides Function GetInvoice(ByVal itemId As Integer) As IDataReader
            Return Reader("GetInvoice", itemId)
        End Function
        Public Overrides Function ListInvoice(ByVal portalId As Integer, ByVal userid As Integer) As IDataReader
            Return Reader("ListInvoice", portalId, userid)
        End Function
        Public Overrides Function AddInvoice(ByVal portalId As Integer, ByVal userId As Integer, ByVal currency As String, ByVal createdDate As Date, ByVal paymentDate As Date, ByVal paidAmount As Decimal, ByVal transactionDetail As String, ByVal finished As Boolean) As Integer
            ' Both dates go through [Date], so an invoice that has no payment date yet
            ' (Date.MinValue) stores NULL for it; the scalar returned is taken as the new
            ' invoice's id.
            Return Scalar("AddInvoice", portalId, userId, currency, [Date](createdDate), [Date](paymentDate), paidAmount, transactionDetail, finished)
        End Function
        Public Overrides Sub UpdateInvoice(ByVal itemId As Integer, ByVal portalId As Integer, ByVal userId As Integer, ByVal currency As String, ByVal createdDate As Date, ByVal paymentDate As Date, ByVal paidAmount As Decimal, ByVal transactionDetail As String, ByVal finished As Boolean)
            ' Uses the same value order as AddInvoice, with the invoice id put first.
            Execute("UpdateInvoice", itemId, portalId, userId, currency, [Date](createdDate), [Date](paymentDate), paidAmount, transactionDetail, finished)
        End Sub
        Public Overrides Sub FinishInvoice(ByVal itemId As Integer, ByVal paidAmount As Decimal, ByVal transactionDetail As String)
            ' Sends only the id, the paid amount and the transaction detail, so completing a
            ' payment does not require the full UpdateInvoice argument list.
            Execute("FinishInvoice", itemId, paidAmount, transactionDetail)
        End Sub
        Public Overrides Sub DeleteInvoice(ByVal itemId As Integer)
            Execute("DeleteInvoice", itemId)
        End Sub
        Public Overrides Function GetInvoiceItem(ByVal itemId As Integer) As IDataReader
            Return Reader("GetInvoiceItem", itemId)
        End Function
        Public Overrides Function ListInvoiceItem(ByVal invoiceId As Integer) As IDataReader
            Return Reader("ListInvoiceItem", invoiceId)
        End Function
        Public Overrides Function AddInvoiceItem(ByVal invoiceId As Integer, ByVal photoId As Integer, ByVal downloadId As Integer, ByVal price As Decimal, ByVal downloadTimes As Integer) As Integer
            ' Returns the new invoice item's id, as converted by Scalar.
            Return Scalar("AddInvoiceItem", invoiceId, photoId, downloadId, price, downloadTimes)
        End Function
        Public Overrides Sub DeleteInvoiceItem(ByVal itemId As Integer)
            Execute("DeleteInvoiceItem", itemId)
        End Sub
        Public Overrides Sub DeleteInvoiceItemByInvoiceId(ByVal invoiceId As Integer)
            ' Keyed by the invoice id rather than by an item id, unlike DeleteInvoiceItem.
            Execute("DeleteInvoiceItemByInvoiceId", invoiceId)
        End Sub
        Public Overrides Function GetCartItem(ByVal itemId As Integer) As IDataReader
            Return Reader("GetCartItem", itemId)
        End Function
        Public Overrides Function ListCartItem(ByVal portalId As Integer, ByVal userId As Integer) As IDataReader
            Return Reader("ListCartItem", portalId, userId)
        End Function
        Public Overrides Function AddCartItem(ByVal portalId As Integer, ByVal userId As Integer, ByVal photoId As Integer, ByVal downloadId As Integer, ByVal tn As String, ByVal title As String, ByVal description As String, ByVal createdDate As Date) As Integer
            ' The created date goes through [Date], and tn, title and description are passed as
            ' given; the returned scalar is taken as the new cart item's id.
            Return Scalar("AddCartItem", portalId, userId, photoId, downloadId, tn, title, description, [Date](createdDate))
        End Function
        Public Overrides Sub DeleteCartItem(ByVal itemId As Integer)
            Execute("DeleteCartItem", itemId)
        End Sub
        Public Overrides Sub EmptyCartItem(ByVal userId As Integer)
            ' Takes only the user id, unlike ListCartItem, which also takes a portal id.
            Execute("EmptyCartItem", userId)
        End Sub
#End Region

#Region " Presentation and users "
        Public Overrides Function GetPresentation(ByVal itemId As Integer) As IDataReader
            Return Reader("GetPresentation", itemId)
        End Function
        Public Overrides Function SafeGetPresentation(ByVal itemId As Integer) As IDataReader
            ' Runs a separate procedure from GetPresentation, with the same single item-id
            ' argument.
            Return Reader("SafeGetPresentation", itemId)
        End Function
        Public Overrides Function ListPresentation() As IDataReader
            ' Called with no values, so SqlHelper runs the procedure without setting any
            ' parameters.
            Return Reader("ListPresentation")
        End Function
        Public Overrides Function ListPresentationByCategory(ByVal categoryName As String) As IDataReader
            Return Reader("ListPresentationByCategory", categoryName)
        End Function
        Public Overrides Function SearchUsers(ByVal portalId As Integer, ByVal prefix As String) As IDataReader
            ' Sends the portal id and then the prefix string.
            Return Reader("SearchUsers", portalId, prefix)
        End Function
#End Region

    End Class

End Namespace
