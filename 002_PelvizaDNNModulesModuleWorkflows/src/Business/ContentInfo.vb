' ContentInfo holds one piece of workflow content: its text, dates, counters, workflow flags,
' version, lock owner, categories and the users who wrote and last changed it. Only user names are
' kept as the durable link to users. AuthorUser and LastUpdateUser resolve a UserInfo from those
' names on first read and cache it, and all the Author* and LastUpdate* properties read through
' them. Status is not stored; it is derived from IsDraft and IsApproved. ContentInfo(Of T) adds a
' typed payload. ContentListController loads a dictionary of ContentInfo keyed by ContentID from
' scoped settings once, edits it in memory, and writes the whole dictionary back after each
' change.
Imports System.Text
Imports System.Xml.Serialization
Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers
Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls
Imports Pelviza.DNN.Services
Imports DotNetNuke
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common.Utilities
Imports System.Web

Namespace Business
    Public Class ContentInfo

        Public Enum Properties
            ContentId
            AuthorID
            ApproverID
            CreatedDate
            LastUpdate
            Title
            Summary
            ContentText
            CategoryIds
            IsApproved
            IsDraft
            Status
            NumberOfViews
            StartDate
            EndDate
            ModuleID
            ImageUrl
            Url
            IsFeatured
            Rating
            RatingCount
            LastUpdateID
            IsSecure
            IsNewWindow
            AuthorEmail
            AuthorUserName
            AuthorFirstName
            AuthorLastName
            LastUpdateEmail
            LastUpdateUserName
            LastUpdateFirstName
            LastUpdateLastName
            PageCount
            CommentCount
            ImageUrlResolved
            Pages
            LockedByUserId
            Version
            ParentId
            CustomProperty
        End Enum

        ''' <summary>
        ''' Cached result of the AuthorUser lookup. It is reset to Nothing whenever AuthorUserName
        ''' is assigned, so the name always wins over a stale cached user.
        ''' </summary>
        Private _AuthorUser As UserInfo
        Private _LastUpdateUser As UserInfo
        ''' <summary>
        ''' Shared by every instance and used only by the Title getter's fallback lookup.
        ''' </summary>
        Private Shared ModuleController As New ModuleController

        ''' <summary>
        ''' Not serialized; only _authorUserName is persisted. The getter looks the name up in the
        ''' current portal first, then with Null.NullInteger as the portal, and finally falls back
        ''' to the current user. Whatever it finds is cached, so an empty or unknown name leaves the
        ''' current user fixed as author for this instance while the stored name stays empty. The
        ''' setter reads value.Username, so assigning Nothing raises a NullReferenceException.
        ''' </summary>
        <XmlIgnore()> _
        Public Property AuthorUser() As UserInfo
            Get
                If _AuthorUser Is Nothing Then
                    If _authorUserName <> "" Then
                        _AuthorUser = UserController.GetUserByName(NukeHelper.PortalSettings.PortalId, _authorUserName, True)
                        If _AuthorUser Is Nothing Then
                            _AuthorUser = UserController.GetUserByName(Null.NullInteger, _authorUserName, True)
                        End If
                    End If
                    If _AuthorUser Is Nothing Then
                        _AuthorUser = UserController.GetCurrentUserInfo
                    End If
                End If
                Return _AuthorUser
            End Get
            Set(ByVal value As UserInfo)
                _AuthorUser = value
                _authorUserName = value.Username
            End Set
        End Property


        ''' <summary>
        ''' Same lookup-and-cache pattern as AuthorUser, keyed on _lastUpdateUserName. An unresolved
        ''' name also yields the current user.
        ''' </summary>
        <XmlIgnore()> _
        Public Property LastUpdateUser() As UserInfo
            Get
                If _LastUpdateUser Is Nothing Then
                    If _lastUpdateUserName <> "" Then
                        _LastUpdateUser = UserController.GetUserByName(NukeHelper.PortalSettings.PortalId, _lastUpdateUserName, True)
                        If _LastUpdateUser Is Nothing Then
                            _LastUpdateUser = UserController.GetUserByName(Null.NullInteger, _lastUpdateUserName, True)
                        End If
                    End If
                    If _LastUpdateUser Is Nothing Then

                        _LastUpdateUser = UserController.GetCurrentUserInfo
                    End If
                End If
                Return _LastUpdateUser
            End Get
            Set(ByVal value As UserInfo)
                _LastUpdateUser = value
                _lastUpdateUserName = value.Username
            End Set
        End Property

        ''' <summary>
        ''' Null.NullInteger marks content that has not been given an id. ContentListController uses
        ''' this value as a dictionary key, so all unsaved items share one key.
        ''' </summary>
        Private _ContentId As Integer = Null.NullInteger

        Public Property ContentID() As Integer
            Get
                Return _ContentId
            End Get
            Set(ByVal Value As Integer)
                _ContentId = Value
            End Set
        End Property
        Private _approverID As Integer = Null.NullInteger

        Public Property ApproverID() As Integer
            Get
                Return _approverID
            End Get
            Set(ByVal Value As Integer)
                _approverID = Value
            End Set
        End Property
        ''' <summary>
        ''' Both timestamps default to local time at construction, not to a null date.
        ''' </summary>
        Private _createdDate As DateTime = Now
        Public Property CreatedDate() As DateTime
            Get
                Return _createdDate
            End Get
            Set(ByVal Value As DateTime)
                _createdDate = Value
            End Set
        End Property
        Private _lastUpdate As DateTime = Now

        Public Property LastUpdate() As DateTime
            Get
                Return _lastUpdate
            End Get
            Set(ByVal Value As DateTime)
                _lastUpdate = Value
            End Set
        End Property
        Private _title As String = ""
        Public Property Title() As String
            Get
                ' An empty title is replaced by the owning module's title, looked up without a tab
                ' id. The result is stored in _title, so later reads and serialization carry it as
                ' if it had been set. A ModuleID of -1 skips the lookup, and a missing module
                ' leaves the title empty.
                If _title = "" AndAlso ModuleID <> -1 Then
                    Dim objModule As ModuleInfo = ModuleController.GetModule(ModuleID, -1, True)
                    If Not objModule Is Nothing Then
                        _title = objModule.ModuleTitle
                    End If
                End If
                Return _title
            End Get

            Set(ByVal Value As String)
                _title = Value
            End Set
        End Property
        Private _summary As String = ""
        Public Property Summary() As String
            Get
                Return _summary
            End Get

            Set(ByVal Value As String)
                _summary = Value
            End Set
        End Property
        Private _ContentText As String = ""
        Public Property ContentText() As String
            Get
                Return _ContentText
            End Get
            Set(ByVal Value As String)
                _ContentText = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty list, never Nothing, unless a caller assigns Nothing.
        ''' </summary>
        Private _CategoryIds As New List(Of Integer)
        Public Property CategoryIds() As List(Of Integer)
            Get
                Return _CategoryIds
            End Get
            Set(ByVal value As List(Of Integer))
                _CategoryIds = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexed property, so content(0) returns the first category. Each access calls
        ''' CategoryController.GetCategories again and indexes the fresh list. An index outside that
        ''' list throws ArgumentOutOfRangeException.
        ''' </summary>
        <XmlIgnore()> _
        Default Public ReadOnly Property Category(ByVal index As Integer) As CategoryInfo
            Get
                Dim catIDs As List(Of CategoryInfo) = CategoryController.GetCategories(Me)
                Return catIDs(index)
            End Get
        End Property

        Private _isApproved As Boolean = False
        Public Property IsApproved() As Boolean
            Get
                Return _isApproved
            End Get
            Set(ByVal Value As Boolean)
                _isApproved = Value
            End Set
        End Property
        ''' <summary>
        ''' Together with _isApproved = False, this makes a new instance report Status Draft.
        ''' </summary>
        Private _isDraft As Boolean = True
        Public Property IsDraft() As Boolean
            Get
                Return _isDraft
            End Get
            Set(ByVal Value As Boolean)
                _isDraft = Value
            End Set
        End Property
        ''' <summary>
        ''' Counters default to Null.NullInteger rather than 0, so "not loaded" can be told apart
        ''' from a real zero.
        ''' </summary>
        Private _numberOfViews As Integer = Null.NullInteger

        Public Property NumberOfViews() As Integer
            Get
                Return _numberOfViews
            End Get
            Set(ByVal Value As Integer)
                _numberOfViews = Value
            End Set
        End Property
        ''' <summary>
        ''' MinValue here and MaxValue for EndDate give an open-ended window by default.
        ''' </summary>
        Private _startDate As DateTime = DateTime.MinValue

        Public Property StartDate() As DateTime
            Get
                Return _startDate
            End Get
            Set(ByVal Value As DateTime)
                _startDate = Value
            End Set
        End Property
        Private _endDate As DateTime = DateTime.MaxValue

        Public Property EndDate() As DateTime
            Get
                Return _endDate
            End Get
            Set(ByVal Value As DateTime)
                _endDate = Value
            End Set
        End Property
        Private _moduleID As Integer = Null.NullInteger

        Public Property ModuleID() As Integer
            Get
                Return _moduleID
            End Get
            Set(ByVal Value As Integer)
                _moduleID = Value
            End Set
        End Property
        Private _imageUrl As String = ""

        Public Property ImageUrl() As String
            Get
                Return _imageUrl
            End Get
            Set(ByVal Value As String)
                _imageUrl = Value
            End Set
        End Property
        Private _url As String = ""

        Public Property Url() As String
            Get
                Return _url
            End Get
            Set(ByVal Value As String)
                _url = Value
            End Set
        End Property
        Private _isFeatured As Boolean = False

        Public Property IsFeatured() As Boolean
            Get
                Return _isFeatured
            End Get
            Set(ByVal Value As Boolean)
                _isFeatured = Value
            End Set
        End Property

        Private _rating As Double = 0
        Public Property Rating() As Double
            Get
                Return _rating
            End Get
            Set(ByVal Value As Double)
                _rating = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to Null.NullInteger while _rating defaults to 0, so an unrated item has rating
        ''' 0 with an unset count.
        ''' </summary>
        Private _ratingCount As Integer = Null.NullInteger
        Public Property RatingCount() As Integer
            Get
                Return _ratingCount
            End Get
            Set(ByVal Value As Integer)
                _ratingCount = Value
            End Set
        End Property

        ''' <summary>
        ''' -1 means unlocked. Lock stores a user id here and Unlock restores -1.
        ''' </summary>
        Private _LockedByUserId As Integer = -1
        Public Property LockedByUserId() As Integer
            Get
                Return _LockedByUserId
            End Get
            Set(ByVal value As Integer)
                _LockedByUserId = value
            End Set
        End Property


        ''' <summary>
        ''' Two-component version text, "1.0" by default. RaiseVersion parses and rewrites it.
        ''' </summary>
        Private _Version As String = New Version(1, 0).ToString(2)

        Public Property Version() As String
            Get
                Return _Version
            End Get
            Set(ByVal value As String)
                ' An empty string is ignored, so the field keeps its previous text (initially
                ' "1.0") and is never blank.
                If value <> "" Then
                    _Version = value
                End If
            End Set
        End Property

        Private _isSecure As Boolean = False
        Public Property IsSecure() As Boolean
            Get
                Return _isSecure
            End Get
            Set(ByVal Value As Boolean)
                _isSecure = Value
            End Set
        End Property
        Private _isNewWindow As Boolean = False
        Public Property IsNewWindow() As Boolean
            Get
                Return _isNewWindow
            End Get
            Set(ByVal Value As Boolean)
                _isNewWindow = Value
            End Set
        End Property
        Private _authorUserName As String = ""
        Public Property AuthorUserName() As String
            Get
                Return _authorUserName
            End Get

            Set(ByVal Value As String)
                ' Clearing the cached user makes the next AuthorUser read resolve the new name.
                _authorUserName = Value
                _AuthorUser = Nothing
            End Set
        End Property
        Private _lastUpdateUserName As String = ""

        Public Property LastUpdateUserName() As String
            Get
                Return _lastUpdateUserName
            End Get

            Set(ByVal Value As String)
                ' Clears the cached user so that LastUpdateUser re-resolves from the new name.
                _lastUpdateUserName = Value
                _LastUpdateUser = Nothing
            End Set
        End Property


        ''' <summary>
        ''' HTML-encodes ContentText through the current request, so this needs an active
        ''' HttpContext. For example, "&lt;b&gt;" becomes "&amp;lt;b&amp;gt;".
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property ContentHtml() As Object
            Get
                Return HttpContext.Current.Server.HtmlEncode(Me.ContentText)

            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property LocalizedStatus() As String
            Get
                ' Uses the Status enum name (Draft, AwaitingApproval or Published) as the resource
                ' key in the shared resource file.
                Return Localization.GetString(Status.ToString, ContentModuleBase.GlobalSharedResourceFile)
            End Get
        End Property

        ''' <summary>
        ''' Derived, not serialized. IsDraft takes precedence: IsDraft True with IsApproved True
        ''' still reads as Draft. Only an approved non-draft reads as Published. The setter writes
        ''' both backing flags at once; any value outside the three cases leaves them unchanged.
        ''' </summary>
        <XmlIgnore()> _
        Public Property Status() As StatusType
            Get
                If Me.IsDraft Then
                    Return StatusType.Draft
                ElseIf Not Me.IsApproved Then
                    Return StatusType.AwaitingApproval
                Else
                    Return StatusType.Published
                End If
            End Get
            Set(ByVal Value As StatusType)
                Select Case Value
                    Case StatusType.Draft
                        _isDraft = True
                        _isApproved = False
                    Case StatusType.AwaitingApproval
                        _isDraft = False
                        _isApproved = False
                    Case StatusType.Published
                        _isDraft = False
                        _isApproved = True
                End Select
            End Set
        End Property

        <XmlIgnore()> _
        Public Property AuthorID() As Integer
            Get
                ' Goes through AuthorUser, so an unresolved author yields the current user's id.
                Return AuthorUser.UserID
            End Get
            Set(ByVal Value As Integer)
                ' Looks the id up in the current portal only. An unknown id, or a user with an
                ' empty user name, leaves the author unchanged without any error.
                Dim usr As UserInfo = UserController.GetUser(NukeHelper.PortalSettings.PortalId, Value, True)
                If usr IsNot Nothing AndAlso usr.Username <> "" Then
                    AuthorUser = usr
                End If
            End Set
        End Property
        ''' <summary>
        ''' Each of these author fields reads through AuthorUser and so triggers its
        ''' lookup-and-fallback on first use.
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property AuthorEmail() As String
            Get
                Return AuthorUser.Membership.Email
            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property AuthorFirstName() As String
            Get
                Return AuthorUser.FirstName
            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property AuthorLastName() As String
            Get
                Return AuthorUser.LastName
            End Get
        End Property


        <XmlIgnore()> _
        Public ReadOnly Property AuthorFullName() As String
            Get
                Return AuthorUser.DisplayName
            End Get
        End Property

        <XmlIgnore()> _
        Public Property LastUpdateID() As Integer
            Get
                ' Same fallback as LastUpdateUser, so an unresolved name gives the current user's
                ' id.
                Return LastUpdateUser.UserID
            End Get
            Set(ByVal Value As Integer)
                ' Current portal only; unknown ids are ignored, as in AuthorID.
                Dim usr As UserInfo = UserController.GetUser(NukeHelper.PortalSettings.PortalId, Value, True)
                If usr IsNot Nothing AndAlso usr.Username <> "" Then
                    LastUpdateUser = usr
                End If
            End Set
        End Property
        <XmlIgnore()> _
        Public ReadOnly Property LastUpdateEmail() As String
            Get
                Return LastUpdateUser.Membership.Email
            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property LastUpdateFirstName() As String
            Get
                Return LastUpdateUser.FirstName
            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property LastUpdateLastName() As String
            Get
                Return LastUpdateUser.LastName
            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property LastUpdateFullName() As String
            Get
                Return LastUpdateUser.DisplayName
            End Get
        End Property

        ''' <summary>
        ''' PageCount, CommentCount and ImageUrlResolved are plain stored values; nothing here
        ''' computes them.
        ''' </summary>
        Private _pageCount As Integer = Null.NullInteger

        Public Property PageCount() As Integer
            Get
                Return _pageCount
            End Get
            Set(ByVal Value As Integer)
                _pageCount = Value
            End Set
        End Property
        Private _commentCount As Integer = Null.NullInteger

        Public Property CommentCount() As Integer
            Get
                Return _commentCount
            End Get
            Set(ByVal Value As Integer)
                _commentCount = Value
            End Set
        End Property
        Private _imageUrlResolved As String = ""

        Public Property ImageUrlResolved() As String
            Get
                Return _imageUrlResolved
            End Get
            Set(ByVal Value As String)
                _imageUrlResolved = Value
            End Set
        End Property

        Private _RelatedContents As New List(Of PageInfo)

        Public Property RelatedContents() As List(Of PageInfo)
            Get
                Return _RelatedContents
            End Get
            Set(ByVal Value As List(Of PageInfo))
                _RelatedContents = Value
            End Set
        End Property


        ''' <summary>
        ''' Overwrites any existing lock without checking who holds it. Passing Nothing throws.
        ''' </summary>
        Public Sub Lock(ByVal user As UserInfo)
            LockedByUserId = user.UserID
        End Sub

        Public Sub Unlock()
            LockedByUserId = -1
        End Sub

        ''' <summary>
        ''' Parses _Version with System.Version and bumps one component. For example, "1.3" raised
        ''' Minor becomes "1.4", and raised Major becomes "2.3", because the minor number is kept. A
        ''' text that is not a valid version makes the parse throw. Other enum values leave the
        ''' version unchanged.
        ''' </summary>
        Public Sub RaiseVersion(ByVal fieldToRaise As VersionField)
            Dim sourceVersion As New Version(_Version)
            Select Case fieldToRaise
                Case VersionField.Minor
                    _Version = New Version(sourceVersion.Major, sourceVersion.Minor + 1).ToString
                Case VersionField.Major
                    _Version = New Version(sourceVersion.Major + 1, sourceVersion.Minor).ToString
            End Select
        End Sub

        ''' <summary>
        ''' Null.NullInteger means no parent.
        ''' </summary>
        Private _ParentId As Integer = Null.NullInteger
        Public Property ParentID() As Integer
            Get
                Return _ParentId
            End Get
            Set(ByVal value As Integer)
                _ParentId = value
            End Set
        End Property


        ''' <summary>
        ''' Initialized per instance, so MetaData is not Nothing unless a caller assigns Nothing.
        ''' </summary>
        Private _metaDatas As New Pelviza.DNN.Entities.MetaDataInfo
        Public Property MetaData() As Pelviza.DNN.Entities.MetaDataInfo
            Get
                Return _metaDatas
            End Get
            Set(ByVal value As Pelviza.DNN.Entities.MetaDataInfo)
                _metaDatas = value
            End Set
        End Property


        ''' <summary>
        ''' Has no initializer, so it is Nothing until assigned; callers must check before use.
        ''' </summary>
        Private _CustomProperty As SerializableDictionary(Of String, String)
        Public Property CustomProperty() As SerializableDictionary(Of String, String)
            Get
                Return _CustomProperty
            End Get
            Set(ByVal value As SerializableDictionary(Of String, String))
                _CustomProperty = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Adds a typed item on top of the shared content fields. The only constructor takes that item,
    ''' so the type has no parameterless constructor.
    ''' </summary>
    Public Class ContentInfo(Of T As {Class, New})
        Inherits ContentInfo

        Private _ContentItem As T

        Public Sub New(ByVal content As T)
            _ContentItem = content
        End Sub

        Public Property ContentItem() As T
            Get
                Return _ContentItem
            End Get
            Set(ByVal value As T)
                _ContentItem = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Wraps a ContentID-keyed dictionary stored as module settings, whose location is decided by
    ''' the module controller's scope.
    ''' </summary>
    Public Class ContentListController

        Private _moduleController As IModuleController
        ''' <summary>
        ''' Used as the settings key unless the scope is portal-wide, in which case the current
        ''' portal id is used instead.
        ''' </summary>
        Private _scopeId As Integer
        Private _contentList As SerializableDictionary(Of Integer, ContentInfo)

        Public Sub New(ByVal moduleController As IModuleController, ByVal scopeId As Integer)
            _scopeId = scopeId
            _moduleController = moduleController
        End Sub

        ''' <summary>
        ''' Loaded once per controller instance and then cached. Later edits change this in-memory
        ''' dictionary until UpdateContents writes it back. Portal scope keys the load on
        ''' NukeHelper.PortalId; any other scope keys it on _scopeId.
        ''' </summary>
        Public ReadOnly Property ContentList() As SerializableDictionary(Of Integer, ContentInfo)
            Get
                If _contentList Is Nothing Then
                    If _moduleController.GetScope = Pelviza.DNN.Settings.SettingsScope.PortalSettings Then
                        _contentList = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of SerializableDictionary(Of Integer, ContentInfo))(_moduleController.GetScope, NukeHelper.PortalId, Nothing, True, _moduleController.GetCacheKey)
                    Else
                        _contentList = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of SerializableDictionary(Of Integer, ContentInfo))(_moduleController.GetScope, _scopeId, Nothing, True, _moduleController.GetCacheKey)
                    End If
                End If
                Return _contentList
            End Get
        End Property

        Public Sub UpdateContent(ByVal content As ContentInfo)
            ' Upsert by ContentID: an existing entry is replaced whole. Content still carrying the
            ' default id all lands on the same Null.NullInteger key and overwrites each other.
            If ContentList.ContainsKey(content.ContentID) Then
                ContentList(content.ContentID) = content
            Else
                ContentList.Add(content.ContentID, content)
            End If
            ' Saves the full dictionary, not just the changed item.
            UpdateContents()
        End Sub
        Public Sub RemoveContent(ByVal contentId As Integer)
            ' Removing an id that is absent neither changes nor saves anything.
            If ContentList.ContainsKey(contentId) Then
                ContentList.Remove(contentId)
                UpdateContents()
            End If
        End Sub

        Public Sub UpdateContents()
            ' If ContentList was never read, there is nothing loaded to save, so nothing is
            ' written.
            If _contentList IsNot Nothing Then
                ' Uses the same portal-or-scope key as the ContentList load, so reads and writes
                ' hit the same settings entry.
                If _moduleController.GetScope = Pelviza.DNN.Settings.SettingsScope.PortalSettings Then
                    Pelviza.DNN.Settings.SettingsController.SetModuleSettings(Of SerializableDictionary(Of Integer, ContentInfo))(_moduleController.GetScope, NukeHelper.PortalId, _contentList, True, _moduleController.GetCacheKey)
                Else
                    Pelviza.DNN.Settings.SettingsController.SetModuleSettings(Of SerializableDictionary(Of Integer, ContentInfo))(_moduleController.GetScope, _scopeId, _contentList, True, _moduleController.GetCacheKey)
                End If
            End If
        End Sub

    End Class

End Namespace
