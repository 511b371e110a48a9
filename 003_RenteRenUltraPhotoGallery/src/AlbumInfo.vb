''' -----------------------------------------------------------------------------
''' Project	 : RenteRen.UltraPhotoGallery
''' Class	 : AlbumInfo
''' -----------------------------------------------------------------------------
''' <summary>
'''     Album details
''' </summary>
''' -----------------------------------------------------------------------------
Public Class AlbumInfo
#Region " Private Members "

    ''' <summary>
    ''' Backing fields for the properties below; several getters transform or fall back instead of
    ''' returning these directly, so a field and its property can read differently.
    ''' </summary>
    Private _itemId As Integer
    Private _portalId As Integer
    Private _moduleId As Integer
    Private _parentId As Integer
    ''' <summary>
    ''' Empty or Nothing here means ServerPath is derived from ModuleId and ItemId instead of being
    ''' taken as stored.
    ''' </summary>
    Private _serverPath As String
    Private _subAlbums As Integer
    Private _photos As Integer
    Private _title As String
    Private _description As String
    Private _audio As String
    Private _audioCaption As String
    Private _logo As String
    Private _createdDate As Date
    Private _lastModifiedDate As Date
    Private _createdByUser As Integer
    ''' <summary>
    ''' Zero or negative here makes the Owner getter fall back to CreatedByUser.
    ''' </summary>
    Private _owner As Integer
    Private _sortOrder As Integer
    Private _composeRoles As String
    Private _moderationRoles As String
    Private _approvalRoles As String
    Private _viewRoles As String
    Private _tnWidth As Integer
    Private _tnHeight As Integer
    Private _maxphotowidth As Integer
    Private _maxphotoheight As Integer
    Private _needApproval As Boolean
    Private _mapFrom As Integer
    Private _useExifAsDescription As Boolean
    Private _exifTemplate As String
    Private _rssUrl As String
    Private _rssRefreshInterval As Integer
    Private _rssLastRefresh As DateTime
    Private _rssGenerator As String

    'Amazon s3 storage
    Private _aws_Bucket As String
    Private _aws_AudioKey As String
    Private _aws_LogoKey As String
    Private _managedFolder As Boolean
#End Region
#Region " Public Properties "

    ''' <summary>
    ''' Also used in the derived default ServerPath, so changing it alters that path whenever no
    ''' explicit path was stored.
    ''' </summary>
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

    ''' <summary>
    ''' Forms the middle segment of the default ServerPath.
    ''' </summary>
    Public Property ModuleId() As Integer
        Get
            Return _moduleId
        End Get
        Set(ByVal Value As Integer)
            _moduleId = Value
        End Set
    End Property

    Public Property ParentId() As Integer
        Get
            Return _parentId
        End Get
        Set(ByVal Value As Integer)
            _parentId = Value
        End Set
    End Property

    ''' <summary>
    ''' In Visual Basic, a Nothing string compares equal to "", so an unset path also takes the
    ''' default; for example, ModuleId 5 and ItemId 12 give UltraPhotoGallery\5\12.
    ''' </summary>
    Public Property ServerPath() As String
        Get
            If _serverPath = "" Then Return "UltraPhotoGallery\" + ModuleId.ToString + "\" + _itemId.ToString
            Return _serverPath
        End Get
        Set(ByVal Value As String)
            _serverPath = Value
        End Set
    End Property

    ''' <summary>
    ''' A stored negative count is clamped to zero on read, so -1 reads as 0 while the field keeps
    ''' -1.
    ''' </summary>
    Public Property SubAlbums() As Integer
        Get
            If _subAlbums < 0 Then Return 0
            Return _subAlbums
        End Get
        Set(ByVal Value As Integer)
            _subAlbums = Value
        End Set
    End Property

    ''' <summary>
    ''' Clamped the same way as SubAlbums: negative stored values read as 0.
    ''' </summary>
    Public Property Photos() As Integer
        Get
            If _photos < 0 Then Return 0
            Return _photos
        End Get
        Set(ByVal Value As Integer)
            _photos = Value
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

    ''' <summary>
    ''' Returns "" rather than Nothing when unset, and turns CR LF pairs into a lone LF, so "a" CR
    ''' LF "b" reads back as "a" LF "b"; the stored text keeps its original line breaks.
    ''' </summary>
    Public Property Description() As String
        Get
            If _description = "" Then Return ""
            Return _description.Replace(vbCrLf, vbLf)
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property Audio() As String
        Get
            Return _audio
        End Get
        Set(ByVal Value As String)
            _audio = Value
        End Set
    End Property

    Public Property AudioCaption() As String
        Get
            Return _audioCaption
        End Get
        Set(ByVal Value As String)
            _audioCaption = Value
        End Set
    End Property

    Public Property Logo() As String
        Get
            Return _logo
        End Get
        Set(ByVal Value As String)
            _logo = Value
        End Set
    End Property

    Public Property TnWidth() As Integer
        Get
            Return _tnWidth
        End Get
        Set(ByVal Value As Integer)
            _tnWidth = Value
        End Set
    End Property

    Public Property TnHeight() As Integer
        Get
            Return _tnHeight
        End Get
        Set(ByVal Value As Integer)
            _tnHeight = Value
        End Set
    End Property

    Public Property CreatedDate() As Date
        Get
            Return _createdDate
        End Get
        Set(ByVal Value As Date)
            _createdDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property CreatedByUser() As Integer
        Get
            Return _createdByUser
        End Get
        Set(ByVal Value As Integer)
            _createdByUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Falls back to CreatedByUser when the stored owner is zero or below; for example, owner -1
    ''' with creator 7 reads as 7.
    ''' </summary>
    Public Property Owner() As Integer
        Get
            If _owner <= 0 Then Return _createdByUser
            Return _owner
        End Get
        Set(ByVal Value As Integer)
            _owner = Value
        End Set
    End Property

    Public Property SortOrder() As Integer
        Get
            Return _sortOrder
        End Get
        Set(ByVal Value As Integer)
            _sortOrder = Value
        End Set
    End Property

    Public Property ComposeRoles() As String
        Get
            Return _composeRoles
        End Get
        Set(ByVal Value As String)
            _composeRoles = Value
        End Set
    End Property

    Public Property ModerationRoles() As String
        Get
            Return _moderationRoles
        End Get
        Set(ByVal Value As String)
            _moderationRoles = Value
        End Set
    End Property

    Public Property ViewRoles() As String
        Get
            Return _viewRoles
        End Get
        Set(ByVal Value As String)
            _viewRoles = Value
        End Set
    End Property

    ''' <summary>
    ''' Resizing is reported on only when both this and MaxPhotoHeight are above zero.
    ''' </summary>
    Public Property MaxPhotoWidth() As Integer
        Get
            Return _maxphotowidth
        End Get
        Set(ByVal Value As Integer)
            _maxphotowidth = Value
        End Set
    End Property

    Public Property MaxPhotoHeight() As Integer
        Get
            Return _maxphotoheight
        End Get
        Set(ByVal Value As Integer)
            _maxphotoheight = Value
        End Set
    End Property
    Public Property NeedApproval() As Boolean
        Get
            Return _needApproval
        End Get
        Set(ByVal Value As Boolean)
            _needApproval = Value
        End Set
    End Property

    ''' <summary>
    ''' True only when both maximum dimensions are positive; a width of 800 with a height of 0 gives
    ''' False.
    ''' </summary>
    Public ReadOnly Property AutoResizing As Boolean
        Get
            Return (MaxPhotoHeight > 0 And MaxPhotoWidth > 0)
        End Get
    End Property

    ''' <summary>
    ''' An empty or Nothing value means the album has no feed, as IsRss shows.
    ''' </summary>
    Public Property RssUrl() As String
        Get
            Return _rssUrl
        End Get
        Set(ByVal value As String)
            _rssUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing and "" both compare equal to "" in Visual Basic, so either gives False.
    ''' </summary>
    Public ReadOnly Property IsRss() As Boolean
        Get
            Return RssUrl <> ""
        End Get
    End Property

    Public Property ApprovalRoles() As String
        Get
            Return _approvalRoles
        End Get
        Set(ByVal Value As String)
            _approvalRoles = Value
        End Set
    End Property

    Public Property ManagedFolder() As Boolean
        Get
            Return _managedFolder
        End Get
        Set(ByVal Value As Boolean)
            _managedFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' True for a flagged folder or any path under UltraPhotoGallery\; because an unset path takes
    ''' that default, an album with no stored path is deletable.
    ''' </summary>
    Public ReadOnly Property CanDelete() As Boolean
        Get
            If ManagedFolder Then Return True
            ' StartsWith here is case-sensitive, so a stored path with different letter case does
            ' not match.
            If ServerPath.StartsWith("UltraPhotoGallery\") Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same path as ServerPath, including its default, with every backslash turned into a forward
    ''' slash; UltraPhotoGallery\5\12 becomes UltraPhotoGallery/5/12.
    ''' </summary>
    Public ReadOnly Property ServerPath_Left() As String
        Get
            Return ServerPath.Replace("\", "/")
        End Get
    End Property

    Public Property AWS_Bucket() As String
        Get
            Return _aws_Bucket
        End Get
        Set(ByVal value As String)
            _aws_Bucket = value
        End Set
    End Property

    Public Property AWS_AudioKey() As String
        Get
            Return _aws_AudioKey
        End Get
        Set(ByVal value As String)
            _aws_AudioKey = value
        End Set
    End Property

    Public Property AWS_LogoKey() As String
        Get
            Return _aws_LogoKey
        End Get
        Set(ByVal value As String)
            _aws_LogoKey = value
        End Set
    End Property
#End Region

End Class
