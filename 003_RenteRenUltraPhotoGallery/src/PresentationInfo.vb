Imports RenteRen.UltraPhotoGallery.Presentation

''' <summary>
''' Describes one display style. Type is the class name that ProviderInstance creates; the remaining
''' properties are plain values kept for the caller.
''' </summary>
Public Class PresentationInfo

    ''' <summary>
    ''' Integer backing fields such as this one read 0 until a value is set; no property here checks
    ''' ranges, so any value, negative included, is stored as given.
    ''' </summary>
    Private _itemId As Integer
    Public Property ItemId() As Integer
        Get
            Return _itemId
        End Get
        Set(ByVal value As Integer)
            _itemId = value
        End Set
    End Property

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Private _description As String
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Private _displayCtl As String
    Public Property DisplayCtl() As String
        Get
            Return _displayCtl
        End Get
        Set(ByVal value As String)
            _displayCtl = value
        End Set
    End Property

    Private _playerName As String

    Private _gallerySettingCtl As String
    ''' <summary>
    ''' The getter works out its result on each read instead of storing it, so changing Name later
    ''' also changes the fallback while no explicit value is set.
    ''' </summary>
    Public Property GallerySettingCtl() As String
        Get
            ' An empty or unset value falls back to Name plus "Appearance", so Name "SideNav"
            ' gives "SideNavAppearance".
            If _gallerySettingCtl = "" Then
                ' If Name is also unset, VB string concatenation treats Nothing as empty, so the
                ' result is just "Appearance".
                Return _name & "Appearance"
            Else
                Return _gallerySettingCtl
            End If
        End Get
        Set(ByVal value As String)
            ' Storing an empty string or Nothing here brings back the Name-based fallback on the
            ' next read.
            _gallerySettingCtl = value
        End Set
    End Property

    Private _resourceFile As String

    Private _configurationFile As String

    Private _type As String
    ''' <summary>
    ''' The text is passed unchanged to PresentationProvider.Instance when ProviderInstance is first
    ''' read.
    ''' </summary>
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property

    Private _defaultWidth As Integer
    ''' <summary>
    ''' Like DefaultHeight, this holds 0 when never set; the class applies no default size of its
    ''' own.
    ''' </summary>
    Public Property DefaultWidth() As Integer
        Get
            Return _defaultWidth
        End Get
        Set(ByVal value As Integer)
            _defaultWidth = value
        End Set
    End Property

    Private _defaultHeight As Integer
    Public Property DefaultHeight() As Integer
        Get
            Return _defaultHeight
        End Get
        Set(ByVal value As Integer)
            _defaultHeight = value
        End Set
    End Property

    Private _restrictPhotoCount As Boolean

    Private _allowFullScreen As Boolean
    ''' <summary>
    ''' Reads False unless set, as with any Boolean field.
    ''' </summary>
    Public Property AllowFullScreen() As Boolean
        Get
            Return _allowFullScreen
        End Get
        Set(ByVal value As Boolean)
            _allowFullScreen = value
        End Set
    End Property

    Private _category As String
    Public Property Category() As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until ProviderInstance is first read; there is no setter, so only that getter
    ''' fills it.
    ''' </summary>
    Private _providerInstance As PresentationProvider
    Public ReadOnly Property ProviderInstance() As PresentationProvider
        Get
            ' Created from Type on first read and then kept. Setting Type afterwards does not
            ' replace an instance already created.
            If _providerInstance Is Nothing Then
                ' If Instance returns Nothing, the field stays Nothing and the next read calls
                ' Instance again, so only a non-Nothing result is kept.
                _providerInstance = PresentationProvider.Instance(Type)
            End If
            Return _providerInstance
        End Get
    End Property

End Class
