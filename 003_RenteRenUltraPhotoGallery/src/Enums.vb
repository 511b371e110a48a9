' The gallery's enumerations. Their values are chosen so that the numeric comparisons the code makes
' between them (and with literals) hold: user permission levels rise from weakest to strongest, and
' media types are bit flags.

''' <summary>How a gallery module runs; stored as an integer in the GalleryMode setting (0 or less = Normal).</summary>
Public Enum RunMode
    Normal = 0
    PersonalGallery = 1
    Community = 2
    ProfileIntegration = 3
    ContentListing = 4
    ' The stand-alone player's names for the same modes: Secure is a shared gallery, Gallery and
    ' Landing show one user's photos.
    Secure = Community
    Gallery = PersonalGallery
    Landing = ProfileIntegration
End Enum

''' <summary>A user's rights on a gallery module, weakest first.</summary>
Public Enum UPGPermission
    None = 0
    AddPhoto = 1
    Compose = AddPhoto
    Approve = 2
    Moderate = 3
    Manage = 4
    GalleryManage = 5
    Full = 6
End Enum

''' <summary>
''' The rights on an album (AlbumController.HasPermission), on the same scale as UPGPermission: the
''' upload and edit screens compare a user's UPGPermission with these.
''' </summary>
Public Enum PermissionType
    View = UPGPermission.AddPhoto
    PostAndComment = UPGPermission.AddPhoto
    Composing = UPGPermission.AddPhoto
    Approval = UPGPermission.Approve
    Manage = UPGPermission.Manage
    Admin = UPGPermission.GalleryManage
    Administer = UPGPermission.GalleryManage
    Administering = UPGPermission.GalleryManage
    Our_Gallery = UPGPermission.GalleryManage
    SuperUser = UPGPermission.GalleryManage
End Enum

''' <summary>The levels the copy-and-paste upload compares a user's UPGPermission with.</summary>
Public Enum AccessTypes
    ContentManage = UPGPermission.AddPhoto
    Moderator = UPGPermission.Approve
    Admin = UPGPermission.GalleryManage
End Enum

''' <summary>Above this level (or as the owner) a user may delete a feed album.</summary>
Public Enum EDIT_MODE
    PRIVATE_ALBUM = UPGPermission.Moderate
End Enum

''' <summary>Above this level (or as the owner) a user may delete a folder album.</summary>
Public Enum PermissionCode
    Read = UPGPermission.Moderate
End Enum

''' <summary>
''' The kind of an item, as bit flags (All = 0 = any kind); the names are also icon file names. The slide
''' presentations keep "HTML" or "Slide" items and items with HTML content, so those names are images too.
''' </summary>
Public Enum MediaType
    All = 0
    Image = 1
    Photo = Image
    Picture = Image
    HTML = Image
    Slide = Image
    Video = 2
    Audio = 4
    Flash = 8
    Pdf = 32
    Unknown = 128
End Enum

Public Enum MediaTypes
    Picture = MediaType.Image
End Enum

''' <summary>The kinds of items a presentation shows (PresentationProvider.SupportedMedia), as MediaType's flags.</summary>
Public Enum PresentationMedia
    Video = MediaType.Video
    Audio = MediaType.Audio
    Flash = MediaType.Flash
End Enum

''' <summary>An item's approval state; the lists take 2 for "approved or not".</summary>
Public Enum PhotoStatus
    Pending = 0
    Approved = 1
End Enum

''' <summary>How many albums a presentation shows: one, a plain list, or the album tree.</summary>
Public Enum MultipleAlbumsSupport
    [Single] = 0
    Plain = 1
    Nested = 2
End Enum

' The module settings read through UPGControlBase's typed accessors: each name is the setting's key.
Public Enum UPGSettingKey_String
    ActiveSocialAPIKey
    AuthorizedRoles
    FirstSortingField
    GalleryManagers
    PreferedPresentation
    Price
    QuotaExclude
    SecondSortingField
    ServerPath
    SortOrder
    ThirdSortingField
    UserKey
    WatermarkImage
    WatermarkPosition
End Enum

Public Enum UPGSettingKey_Int
    AlbumLogoHeight
    AlbumLogoWidth
    AutoSyncInterval
    DataSource
    GalleryHeight
    GalleryMode
    GalleryWidth
    MaxAlbums
    UserQuota
End Enum

Public Enum UPGSettingKey_Boolean
    ActiveSocialIntegration
    EncryptUserID
    FixedThumbnailSize
    LinkOriginalFile
    SellSinglePhoto
    SetPermissionByUser
    ShowCopyright
    ShowLicenseScreen
    ShowLinkedDownload
    SupportAudios
    SupportFlashs
    SupportImages
    SupportVideos
    UVGIntegration
    ViewPermission
End Enum

''' <summary>The purchased-items module's settings.</summary>
Public Enum UPGSettingKey_Str
    PageSize
    InvoicePrefix
End Enum

Namespace Scheduling
    ''' <summary>What the S3 transfer moves: an album's files (A) or an item's (P).</summary>
    Public Enum UploadItemType
        A
        P
    End Enum
End Namespace
