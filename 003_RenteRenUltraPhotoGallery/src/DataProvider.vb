' Defines the storage contract for the gallery's albums, photos, comments, ratings, tags,
' invoices, cart items, presentations and user search. Concrete storage code inherits this class
' and overrides every member. One concrete provider is created by the shared constructor the first
' time the class is touched, and the controllers in this document reach storage only through
' Instance(). Read methods return an IDataReader, which the controllers hand straight to
' DotNetNuke's CBO helpers to fill info objects or ArrayLists. Most write methods return an
' Integer that the controllers pass back to their callers.
Imports DotNetNuke

Public MustInherit Class DataProvider

    ''' <summary>
    ''' The single shared provider for the whole application domain. It stays Nothing until
    ''' CreateProvider has run.
    ''' </summary>
    Private Shared objProvider As DataProvider = Nothing

    ''' <summary>
    ''' The runtime runs a shared constructor once, before any shared member is first used, so
    ''' Instance never sees the field before creation. If creation throws here, the type fails to
    ''' initialize, and later uses of DataProvider throw TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        CreateProvider()
    End Sub

    Private Shared Sub CreateProvider()
        ' Asks DotNetNuke's reflection helper to build the class for the configured "data"
        ' provider from the given namespace and assembly. CType throws InvalidCastException if the
        ' created object does not inherit DataProvider.
        objProvider = CType(Framework.Reflection.CreateObject("data", "RenteRen.UltraPhotoGallery.Data", "RenteRen.UltraPhotoGallery"), DataProvider)
    End Sub

    ''' <summary>
    ''' Returns the object cached at type initialization; it creates nothing itself. Shadows hides
    ''' any inherited member with the same name.
    ''' </summary>
    Public Shared Shadows Function Instance() As DataProvider
        Return objProvider
    End Function

#Region " Album Method "
    ''' <summary>
    ''' Album reads return readers that callers map with CBO. The Integer result of AddAlbum is
    ''' returned as-is to the caller.
    ''' </summary>
    Public MustOverride Function AddAlbum(ByVal album As AlbumInfo) As Integer
    Public MustOverride Function GetAlbum(ByVal itemId As Integer) As IDataReader
    Public MustOverride Function GetFirstAlbum(ByVal moduleId As Integer) As IDataReader
    Public MustOverride Sub UpdateAlbum(ByVal album As AlbumInfo)
    Public MustOverride Function ListAlbum(ByVal moduleId As Integer, ByVal parentId As Integer) As IDataReader
    ''' <summary>
    ''' This overload differs from the one above by taking three arguments; max and sortBy are
    ''' passed through to the implementation without checking.
    ''' </summary>
    Public MustOverride Function ListAlbum(ByVal moduleId As Integer, ByVal max As Integer, ByVal sortBy As String) As IDataReader
    Public MustOverride Function ListAlbumByUser(ByVal moduleId As Integer, ByVal parentId As Integer, ByVal userId As Integer) As IDataReader
    Public MustOverride Function ListAlbumByUserWork(ByVal moduleId As Integer, ByVal userId As Integer) As IDataReader
    Public MustOverride Function ListAlbumByPortal(ByVal portalId As Integer) As IDataReader
    Public MustOverride Function ListTransferableAlbum(ByVal maxItems As Integer) As IDataReader
    Public MustOverride Sub DeleteAlbum(ByVal itemId As Integer)
    Public MustOverride Function IsAlbumOwner(ByVal moduleId As Integer, ByVal userId As Integer) As Boolean
#End Region

#Region " Photo Method "
    ''' <summary>
    ''' Photo members follow the same pattern: readers for reads, an Integer from AddPhoto, and Subs
    ''' for updates, approval, transfer and delete.
    ''' </summary>
    Public MustOverride Function AddPhoto(ByVal photo As PhotoInfo) As Integer
    Public MustOverride Sub UpdatePhoto(ByVal photo As PhotoInfo)
    Public MustOverride Sub UpdatePhotoGPS(ByVal photo As PhotoInfo)
    ''' <summary>
    ''' The two ListPhoto overloads differ in argument count (four against five), so VB picks
    ''' between them at compile time.
    ''' </summary>
    Public MustOverride Function ListPhoto(ByVal albumId As Integer, ByVal status As Integer, ByVal mediaType As Integer, ByVal directFileOnly As Boolean) As IDataReader
    Public MustOverride Function ListPhoto(ByVal moduleId As Integer, ByVal albumId As Integer, ByVal max As Integer, ByVal sortBy As String, ByVal mediaType As Integer) As IDataReader
    Public MustOverride Function ListAllPhoto(ByVal moduleId As Integer, ByVal userId As Integer, ByVal status As Integer) As IDataReader
    Public MustOverride Function ListPhotoByDownloadId(ByVal albumId As Integer, ByVal downloadId As Integer) As IDataReader
    Public MustOverride Function ListPhotoByUserId(ByVal moduleId As Integer, ByVal userId As Integer, ByVal mediaType As Integer) As IDataReader
    ''' <summary>
    ''' The five-argument overload adds status and directFileOnly to the three-argument overload
    ''' above.
    ''' </summary>
    Public MustOverride Function ListPhotoByUserId(ByVal albumId As Integer, ByVal userId As Integer, ByVal status As Integer, ByVal mediaType As Integer, ByVal directFileOnly As Boolean) As IDataReader
    Public MustOverride Sub ApprovePhoto(ByVal itemId As Integer)
    Public MustOverride Function GetPhoto(ByVal itemId As Integer) As IDataReader
    Public MustOverride Function ListApprovedPhoto(ByVal albumId As Integer, ByVal createdByUser As Integer) As IDataReader
    Public MustOverride Function ListTransferablePhoto(ByVal maxItems As Integer) As IDataReader
    Public MustOverride Function ListPhotoByModuleId(ByVal moduleId As Integer, ByVal portalId As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal useTakendate As Boolean, ByVal mediaType As Integer) As IDataReader
    Public MustOverride Function ListPhotoByTagId(ByVal tagId As Integer) As IDataReader
    Public MustOverride Function ListPhotoByTag(ByVal tag As String) As IDataReader
    Public MustOverride Function ListTopX(ByVal moduleId As Integer, ByVal x As Integer) As IDataReader
    Public MustOverride Function Search(ByVal portalId As Integer, ByVal keyword As String, ByVal wordMode As Boolean, ByVal searchInGallery As Integer) As IDataReader
    Public MustOverride Function ListPhotoCalendarByUserId(ByVal userId As Integer, ByVal moduleId As Integer) As IDataReader
    Public MustOverride Sub DeletePhoto(ByVal itemId As Integer)
    Public MustOverride Sub TransferPhoto(ByVal itemId As Integer, ByVal albumId As Integer)
    Public MustOverride Function ListPurchasedItems(ByVal userId As Integer) As IDataReader
    Public MustOverride Function IsUserPurchased(ByVal photoId As Integer, ByVal userId As Integer) As Boolean
#End Region

#Region " Comment Method "
    ''' <summary>
    ''' The two ListComment overloads differ in argument count; the one-argument form takes a
    ''' videoId rather than a module and album.
    ''' </summary>
    Public MustOverride Function ListComment(ByVal moduleId As Integer, ByVal albumId As Integer, ByVal max As Integer, ByVal sortBy As String) As IDataReader
    Public MustOverride Function GetComment(ByVal itemId As Integer) As IDataReader
    Public MustOverride Function ListComment(ByVal videoId As Integer) As IDataReader
    Public MustOverride Function AddComment(ByVal photoId As Integer, ByVal userId As Integer, ByVal userIP As String, ByVal userFullName As String, ByVal comment As String, ByVal email As String, ByVal createdDate As Date) As Integer
    Public MustOverride Sub DeleteComment(ByVal itemId As Integer)
#End Region

#Region " Rating Method "
    ''' <summary>
    ''' Adding a rating and checking for a duplicate are separate members, and nothing here makes
    ''' AddRating check first. Callers that want one rating per user or IP must call
    ''' IsDuplicatedRating themselves.
    ''' </summary>
    Public MustOverride Function AddRating(ByVal userId As Integer, ByVal userIP As String, ByVal photoId As Integer, ByVal rating As Integer) As Integer
    Public MustOverride Function IsDuplicatedRating(ByVal photoId As Integer, ByVal userId As Integer, ByVal userIP As String) As Boolean
#End Region

#Region " Tag Method "
    Public MustOverride Function ListTag(ByVal moduleId As Integer, ByVal max As Integer, ByVal sortBy As String) As IDataReader
    Public MustOverride Function GetTag(ByVal itemId As Integer) As IDataReader
    ''' <summary>
    ''' The single-argument ListTag overload lists tags by photo. The three-argument overload above
    ''' lists them by module, with a limit and a sort field.
    ''' </summary>
    Public MustOverride Function ListTag(ByVal photoId As Integer) As IDataReader
    ''' <summary>
    ''' The third parameter is an Integer named createdDate. TagController.Add fills it with
    ''' TagInfo.CreatedByUser.
    ''' </summary>
    Public MustOverride Function AddTag(ByVal moduleId As Integer, ByVal tag As String, ByVal createdDate As Integer) As Integer
    ''' <summary>
    ''' Takes every tag for a photo as one string. TagController passes its string through
    ''' unchanged, so any splitting happens in the concrete provider.
    ''' </summary>
    Public MustOverride Sub EnsureTag(ByVal photoId As Integer, ByVal userId As Integer, ByVal tags As String)
    Public MustOverride Sub DeleteTag(ByVal itemId As Integer)
#End Region

#Region " Invoice Method "
    Public MustOverride Function GetInvoice(ByVal itemId As Integer) As IDataReader
    Public MustOverride Function ListInvoice(ByVal portalId As Integer, ByVal userid As Integer) As IDataReader
    ''' <summary>
    ''' AddInvoice and UpdateInvoice take the full set of invoice fields, whereas FinishInvoice
    ''' below changes only the paid amount and the transaction detail.
    ''' </summary>
    Public MustOverride Function AddInvoice(ByVal portalId As Integer, ByVal userId As Integer, ByVal currency As String, ByVal createdDate As Date, ByVal paymentDate As Date, ByVal paidAmount As Decimal, ByVal transactionDetail As String, ByVal finished As Boolean) As Integer
    Public MustOverride Sub UpdateInvoice(ByVal itemId As Integer, ByVal portalId As Integer, ByVal userId As Integer, ByVal currency As String, ByVal createdDate As Date, ByVal paymentDate As Date, ByVal paidAmount As Decimal, ByVal transactionDetail As String, ByVal finished As Boolean)
    Public MustOverride Sub FinishInvoice(ByVal itemId As Integer, ByVal paidAmount As Decimal, ByVal transactionDetail As String)
    Public MustOverride Sub DeleteInvoice(ByVal itemId As Integer)
#End Region

#Region " InvoiceItem Method "
    Public MustOverride Function GetInvoiceItem(ByVal itemId As Integer) As IDataReader
    Public MustOverride Function ListInvoiceItem(ByVal invoiceId As Integer) As IDataReader
    Public MustOverride Function AddInvoiceItem(ByVal invoiceId As Integer, ByVal photoId As Integer, ByVal downloadId As Integer, ByVal price As Decimal, ByVal downloadTimes As Integer) As Integer
    Public MustOverride Sub DeleteInvoiceItem(ByVal itemId As Integer)
    ''' <summary>
    ''' Removes invoice items by their parent invoice rather than by item id.
    ''' </summary>
    Public MustOverride Sub DeleteInvoiceItemByInvoiceId(ByVal invoiceId As Integer)
#End Region

#Region " CartItem Method "
    Public MustOverride Function GetCartItem(ByVal itemId As Integer) As IDataReader
    Public MustOverride Function ListCartItem(ByVal portalId As Integer, ByVal userId As Integer) As IDataReader
    Public MustOverride Function AddCartItem(ByVal portalId As Integer, ByVal userId As Integer, ByVal photoId As Integer, ByVal downloadId As Integer, ByVal tn As String, ByVal title As String, ByVal description As String, ByVal createdDate As Date) As Integer
    Public MustOverride Sub DeleteCartItem(ByVal itemId As Integer)
    ''' <summary>
    ''' EmptyCartItem takes only a userId, while ListCartItem also takes a portalId.
    ''' </summary>
    Public MustOverride Sub EmptyCartItem(ByVal userId As Integer)
#End Region

#Region " Presentation Method "
    Public MustOverride Function GetPresentation(ByVal itemId As Integer) As IDataReader
    ''' <summary>
    ''' Has the same signature as GetPresentation; PresentationController exposes the two as Get and
    ''' SafeGet.
    ''' </summary>
    Public MustOverride Function SafeGetPresentation(ByVal itemId As Integer) As IDataReader
    Public MustOverride Function ListPresentation() As IDataReader
    Public MustOverride Function ListPresentationByCategory(ByVal categoryName As String) As IDataReader
#End Region

#Region " Users Method "
    ''' <summary>
    ''' Looks up users in a portal by a prefix string.
    ''' </summary>
    Public MustOverride Function SearchUsers(ByVal portalId As Integer, ByVal prefix As String) As IDataReader
#End Region

End Class
