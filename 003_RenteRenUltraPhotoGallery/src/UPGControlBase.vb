' Serves as a shared base for the gallery's DotNetNuke module controls and resolves the request
' and module state that derived controls read. Typed default-indexer overloads read module
' settings by enum member name or by raw string key, fall back to Utility.GetUMGDefault, and write
' through ModuleController. GalleryMode, the gallery dimensions, ServerPath and DefaultAlbum are
' built on those lookups. GalleryMode in turn decides how UserKeyId picks the gallery owner, how
' UserPermission grants rights and how ListAlbum filters albums. Choosing a presentation combines
' the query string, per-user and module-wide settings, the license edition and a fallback for
' iPhone and iPad clients. Permission results and the presentation table live in DataCache, so
' role or presentation changes are not seen while those entries stay cached.
Imports System.Web
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Localization
Imports RenteRen.License2

Public Class UPGControlBase
    Inherits GlbControlBase
    Private _filesystemcontroller As FileSystemController

    ''' <summary>
    ''' Creates the controller on first access from the current portal settings and module id, then
    ''' reuses it for the rest of this control instance's life.
    ''' </summary>
    Public ReadOnly Property FileSystemControllerInstance() As FileSystemController
        Get
            If _filesystemcontroller Is Nothing Then
                _filesystemcontroller = New FileSystemController(Me.PortalSettings, Me.ModuleId)
            End If
            Return _filesystemcontroller
        End Get
    End Property

#Region "Properties"
    Public ReadOnly Property AlbumId() As Integer
        Get
            ' Read from the query string and parsed by Utility.SafeParse on every access; nothing
            ' is stored.
            Return Utility.SafeParse(Request.QueryString("albumId"))
        End Get
    End Property

    Public ReadOnly Property PhotoId() As Integer
        Get
            Return Utility.SafeParse(Request.QueryString("photoId"))
        End Get
    End Property

    ''' <summary>
    ''' Resolves whose gallery the page shows, with a different rule for each mode. Profile
    ''' integration accepts a numeric id or a user name, and falls back to the signed-in user when
    ''' the value is blank or the name is unknown. Personal-gallery mode accepts a numeric id or an
    ''' encrypted one. Every other mode simply uses the signed-in user.
    ''' </summary>
    Public ReadOnly Property UserKeyId() As Integer
        Get
            If GalleryMode = RunMode.ProfileIntegration Then
                ' The query parameter's name is itself a module setting, so the key is looked up
                ' rather than written as a literal.
                Dim userName As String = Request.QueryString(Me.UPGSetting(UPGSettingKey_String.UserKey))
                If userName = "" Then
                    Return UserInfo.UserID
                Else
                    If IsNumeric(userName) Then
                        Return Utility.SafeParse(userName)
                    Else
                        Dim user As DotNetNuke.Entities.Users.UserInfo = UserController.GetUserByName(PortalId, userName)
                        If user Is Nothing Then
                            Return UserInfo.UserID
                        Else
                            Return user.UserID
                        End If
                    End If
                End If
            ElseIf GalleryMode = RunMode.PersonalGallery Then
                Dim keyId As Integer = -1
                Dim str As String = Request.QueryString(Me.UPGSetting(UPGSettingKey_String.UserKey))
                If IsNumeric(str) Then
                    keyId = Utility.SafeToInt(str)
                Else
                    Try
                        ' A value that cannot be decrypted throws, the exception is swallowed, and
                        ' keyId stays -1 so the fallback below applies.
                        keyId = Utility.SafeToInt(MD5.DecryptString(str))
                    Catch ex As Exception

                    End Try
                End If

                If keyId > 0 Then
                    Return keyId
                Else
                    ' Example: a key that fails to decrypt leaves -1; a signed-in user 12 then
                    ' gets 12, and an anonymous visitor (UserID not above 0) gets 0.
                    If UserInfo.UserID > 0 Then
                        Return UserInfo.UserID
                    Else
                        Return 0
                    End If
                End If
            Else
                'this page is not in UPG mode, dont care UserKeyId. Just return UserInfo.UserID
                Return UserInfo.UserID
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when the user is in the module's edit roles, the active tab's administrator roles or
    ''' the portal administrator role. False when no module configuration is attached.
    ''' </summary>
    Private ReadOnly Property Editable() As Boolean
        Get
            Dim ret As Boolean = False
            Dim mi As ModuleInfo = Me.ModuleConfiguration
            If mi IsNot Nothing Then
                ret = (PortalSecurity.IsInRoles(mi.AuthorizedEditRoles) OrElse _
                    PortalSecurity.IsInRoles(Me.PortalSettings.ActiveTab.AdministratorRoles) OrElse _
                    PortalSecurity.IsInRoles(Me.PortalSettings.AdministratorRoleName))
            End If
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Per-instance memo of the computed permission. None doubles as the not-yet-computed marker,
    ''' so a user whose result is None repeats the shared-cache lookup on each access.
    ''' </summary>
    Private _userPermission As UPGPermission
    Public ReadOnly Property UserPermission() As UPGPermission
        Get
            If _userPermission = UPGPermission.None Then
                _userPermission = UPGPermission.None
                ' One hashtable per module, keyed by user id, is shared across requests through
                ' DataCache. A stored result is therefore reused for every later request from that
                ' user on this module.
                Dim key As String = "UPGPermissionCenter_" & Me.ModuleId.ToString
                Dim userPermissionCenter As Hashtable = DataCache.GetCache(key)
                If userPermissionCenter Is Nothing Then userPermissionCenter = New Hashtable

                If userPermissionCenter.Contains(UserInfo.UserID) Then
                    _userPermission = CInt(userPermissionCenter(UserInfo.UserID))
                Else
                    ' Editors and administrators get Full in every mode. Otherwise the mode
                    ' decides; Normal, ProfileIntegration and ContentListing fall through and
                    ' leave None.
                    If Editable Then
                        _userPermission = UPGPermission.Full
                    Else
                        Select Case GalleryMode
                            Case RunMode.Normal
                            Case RunMode.ProfileIntegration
                            Case RunMode.ContentListing

                            Case RunMode.Community
                                If Utility.IsInRole(Me.UserId, Me.UPGSetting(UPGSettingKey_String.AuthorizedRoles), Me.PortalId) Then
                                    _userPermission = UPGPermission.GalleryManage
                                End If

                            Case RunMode.PersonalGallery
                                If Utility.IsInRole(Me.UserId, Me.UPGSetting(UPGSettingKey_String.GalleryManagers), Me.PortalId) Then
                                    _userPermission = UPGPermission.GalleryManage
                                Else
                                    ' Walks every album of the module. A Manage right on any album
                                    ' sets Manage and ends the walk at once. Approve and AddPhoto
                                    ' are assigned only while the current level is below them in
                                    ' the enum's order, so a later album can raise the level but
                                    ' not lower it.
                                    Dim aryAlbum As ArrayList = AlbumController.List(Me.ModuleId)
                                    Dim album As AlbumInfo
                                    For idx As Integer = 0 To aryAlbum.Count - 1
                                        album = CType(aryAlbum.Item(idx), AlbumInfo)
                                        If AlbumController.HasPermission(album, Me.UserInfo, PermissionType.Manage) Then
                                            _userPermission = UPGPermission.Manage
                                            Exit For
                                        End If

                                        If _userPermission < UPGPermission.Approve Then
                                            If AlbumController.HasPermission(album, Me.UserInfo, PermissionType.Approval) Then
                                                _userPermission = UPGPermission.Approve
                                            End If
                                        End If
                                        If _userPermission < UPGPermission.AddPhoto Then
                                            If AlbumController.HasPermission(album, Me.UserInfo, PermissionType.Composing) Then
                                                _userPermission = UPGPermission.AddPhoto
                                            End If
                                        End If

                                    Next
                                End If
                        End Select
                    End If
                    ' The table comes from a cache shared by concurrent requests, so the write is
                    ' taken under its SyncRoot lock before the table is stored back.
                    SyncLock userPermissionCenter.SyncRoot
                        userPermissionCenter(UserInfo.UserID) = _userPermission
                    End SyncLock
                    DataCache.SetCache(key, userPermissionCenter)
                End If
            End If
            Return _userPermission
        End Get
    End Property

#End Region


    ' <summary>
    ' Direct to UPGSettingKey_String
    ' </summary>
    ' <remarks>
    ' Such as (Setting[UPGSettingKey_String.Height, the input key type must be UPGSettingKey_String 
    ' </remarks>
    Default Public Property UPGSetting(ByVal key As UPGSettingKey_String) As String
        Get
            ' The enum member's name is the setting key. A key missing from module settings falls
            ' back to Utility.GetUMGDefault, and the setter writes straight to the module setting
            ' store through ModuleController.
            Dim k As String = CType(key, UPGSettingKey_String).ToString
            If Me.Settings.Contains(k) Then
                Return CType(Me.Settings.Item(k), String)
            Else
                Return Utility.GetUMGDefault(k)
            End If
        End Get
        Set(ByVal value As String)
            Dim k As String = CType(key, UPGSettingKey_String).ToString
            ModuleController.UpdateModuleSetting(Me.ModuleId, k, value)
        End Set
    End Property

    ''<summary>
    ''Direct to UPGSettingKey_Int
    ''</summary>
    ''<remarks>
    ''Such as (Setting[UPGSettingKey_Int.GalleryHeight, the input key type must be UPGSettingKey_Int 
    ''</remarks>
    Default Public Property UPGSetting(ByVal key As UPGSettingKey_Int) As Integer
        Get
            Dim k As String = CType(key, UPGSettingKey_Int).ToString
            If Me.Settings.Contains(k) Then
                ' Both the stored text and the default text go through Utility.SafeParse, so
                ' callers always receive an Integer.
                Return Utility.SafeParse(CType(Me.Settings.Item(k), String))
            Else
                Return Utility.SafeParse(Utility.GetUMGDefault(k))
            End If
        End Get
        Set(ByVal value As Integer)
            Dim k As String = CType(key, UPGSettingKey_Int).ToString
            ModuleController.UpdateModuleSetting(Me.ModuleId, k, value.ToString)
        End Set
    End Property

    ''<summary>
    ''Direct to UPGSettingKey_Boolean
    ''</summary>
    ''<remarks>
    ''Such as (Setting[UPGSettingKey_Boolean.AspectRatio, the input key type must be UPGSettingKey_Boolean 
    ''</remarks>
    Default Public Property UPGSetting(ByVal key As UPGSettingKey_Boolean) As Boolean
        Get
            Dim k As String = CType(key, UPGSettingKey_Boolean).ToString
            If Me.Settings.Contains(k) Then
                ' Stored and default text are both converted with Utility.SafeToBoolean.
                Return Utility.SafeToBoolean(CType(Me.Settings.Item(k), String))
            Else
                Return Utility.SafeToBoolean(Utility.GetUMGDefault(k))
            End If
        End Get
        Set(ByVal value As Boolean)
            Dim k As String = CType(key, UPGSettingKey_Boolean).ToString
            ModuleController.UpdateModuleSetting(Me.ModuleId, k, value.ToString)
        End Set
    End Property

    ''<summary>
    ''Direct to a setting by its string key
    ''</summary>
    ''<remarks>
    ''Such as (Setting[_Width, the input key type must be string 
    ''</remarks>
    Default Public Property UPGSetting(ByVal key As String) As String
        Get
            ' Raw string keys allow composed names, such as a presentation key with a user id
            ' appended, which no enum member can express.
            Dim k As String = CType(key, String).ToString
            If Me.Settings.Contains(k) Then
                Return CType(Me.Settings.Item(k), String)
            Else
                Return Utility.GetUMGDefault(k)
            End If
        End Get
        Set(ByVal value As String)
            Dim k As String = CType(key, String).ToString
            ModuleController.UpdateModuleSetting(Me.ModuleId, k, value)
        End Set
    End Property

    Public Property GalleryWidth() As Integer
        Get
            ' A negative stored width means the module-wide preferred presentation's default width
            ' is used instead.
            Dim ret As Integer = Me.UPGSetting(UPGSettingKey_Int.GalleryWidth)
            If ret < 0 Then ret = Me.GlbPreferedPresentation.DefaultWidth
            Return ret
        End Get
        Set(ByVal value As Integer)
            Me.UPGSetting(UPGSettingKey_Int.GalleryWidth) = value
        End Set
    End Property

    Public ReadOnly Property GalleryWidthEx() As Integer
        Get
            ' Outside personal-gallery mode this is just GalleryWidth. In personal-gallery mode
            ' the owner's own presentation setting is read under PreferedPresentation plus
            ' UserKeyId; for owner 7 that key is PreferedPresentation7. When that value is set and
            ' differs from the module-wide setting, the width comes from the presentation that
            ' PreferedPresentation resolves for this request.
            If Me.GalleryMode <> RunMode.PersonalGallery Then
                Return Me.GalleryWidth
            Else
                Dim picKey As String = UPGSettingKey_String.PreferedPresentation.ToString & Me.UserKeyId.ToString
                Dim picName As String = Me.UPGSetting(picKey)
                If picName = "" Then
                    Return Me.GalleryWidth
                Else
                    If Me.UPGSetting(UPGSettingKey_String.PreferedPresentation) <> picName Then
                        Return Me.PreferedPresentation(Me.UserId).DefaultWidth
                    Else
                        Return Me.GalleryWidth
                    End If
                End If
            End If
        End Get
    End Property

    Public Property GalleryHeight() As Integer
        Get
            Dim ret As Integer = Me.UPGSetting(UPGSettingKey_Int.GalleryHeight)
            ' A negative stored height means the module-wide preferred presentation's default
            ' height is used instead.
            If ret < 0 Then ret = Me.GlbPreferedPresentation.DefaultHeight
            Return ret
        End Get
        Set(ByVal value As Integer)
            Me.UPGSetting(UPGSettingKey_Int.GalleryHeight) = value
        End Set
    End Property

    Public ReadOnly Property GalleryHeightEx() As Integer
        Get
            ' Uses the same selection as GalleryWidthEx, but returns heights.
            If Me.GalleryMode <> RunMode.PersonalGallery Then
                Return Me.GalleryHeight
            Else
                Dim picKey As String = UPGSettingKey_String.PreferedPresentation.ToString & Me.UserKeyId.ToString
                Dim picName As String = Me.UPGSetting(picKey)
                If picName = "" Then
                    Return Me.GalleryHeight
                Else
                    If Me.UPGSetting(UPGSettingKey_String.PreferedPresentation) <> picName Then
                        Return Me.PreferedPresentation(Me.UserId).DefaultHeight
                    Else
                        Return Me.GalleryHeight
                    End If
                End If
            End If
        End Get
    End Property

    Public Property GalleryMode() As RunMode
        Get
            ' Values of zero or below map to Normal; positive values are cast to RunMode
            ' unchanged.
            Dim ret As Integer = Me.UPGSetting(UPGSettingKey_Int.GalleryMode)
            If ret > 0 Then
                Return CType(ret, RunMode)
            Else
                Return RunMode.Normal
            End If
        End Get
        Set(ByVal value As RunMode)
            Me.UPGSetting(UPGSettingKey_Int.GalleryMode) = CInt(value)
        End Set
    End Property

    Public Property ServerPath() As String
        Get
            ' An empty setting gives a per-module relative path; for example, module 415 yields
            ' UltraPhotoGallery\415.
            Dim ret As String = Me.UPGSetting(UPGSettingKey_String.ServerPath)
            If ret = "" Then
                Return "UltraPhotoGallery\" & Me.ModuleId.ToString
            Else
                Return ret
            End If
        End Get
        Set(ByVal value As String)
            Me.UPGSetting(UPGSettingKey_String.ServerPath) = value
        End Set
    End Property

    Public Property DefaultAlbum() As Integer
        Get
            ' Personal galleries keep one default album per owner under DefaultAlbum_ followed by
            ' UserKeyId, so owner 7 reads DefaultAlbum_7. Profile-integration mode always returns
            ' -1, and other modes share the plain key. A missing key also yields -1, meaning no
            ' default.
            Dim defaultAlbumKey As String = "DefaultAlbum"
            If Me.GalleryMode = RunMode.PersonalGallery Then
                defaultAlbumKey &= "_" & Me.UserKeyId.ToString
            ElseIf Me.GalleryMode = RunMode.ProfileIntegration Then
                Return -1
            End If
            If Me.Settings.Contains(defaultAlbumKey) Then
                Return Utility.SafeParse(CType(Me.Settings.Item(defaultAlbumKey), String))
            Else
                Return -1
            End If
        End Get
        Set(ByVal value As Integer)
            ' Writes go straight to the module setting store. In personal-gallery mode the key
            ' suffix is the signed-in user's UserId.
            Dim defaultAlbumKey As String = "DefaultAlbum"
            If Me.GalleryMode = RunMode.PersonalGallery Then
                defaultAlbumKey &= "_" & Me.UserId.ToString()
            End If
            ModuleController.UpdateModuleSetting(Me.ModuleId, defaultAlbumKey, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Personal galleries, and community galleries for users below Manage, list only the albums
    ''' tied to the given user under parentId. All other cases list every album under parentId.
    ''' </summary>
    Public Function ListAlbum(ByVal moduleId As Integer, ByVal parentId As Integer, ByVal userId As Integer) As ArrayList
        If GalleryMode = RunMode.PersonalGallery Then
            Return AlbumController.ListByUser(moduleId, parentId, userId)
        ElseIf GalleryMode = RunMode.Community And UserPermission < UPGPermission.Manage Then
            Return AlbumController.ListByUser(moduleId, parentId, userId)
        Else
            Return AlbumController.List(moduleId, parentId)
        End If
    End Function

    ''' <summary>
    ''' iPhone and iPad user agents are treated as lacking Flash. Any other agent counts as
    ''' supporting it, including a missing header, whose null IndexOf call throws and is caught.
    ''' </summary>
    Protected Function IsClientSupportsFlash() As Boolean
        Try
            Dim userAgent As String = Request.ServerVariables("HTTP_USER_AGENT")
            If userAgent.IndexOf("iPhone") > 0 Or userAgent.IndexOf("iPad") > 0 Then
                Return False
            End If

        Catch ex As Exception

        End Try
        Return True
    End Function

    Protected Function IsValidPresentation(ByVal name As String) As Boolean
        ' Removes all restrictions when Activated(4) is false, when the host is localhost, or when
        ' the edition is Professional.
        If Not License.GetActivationStatus(Constant.SKU).Activated(4) Then Return True
        If Request.ServerVariables("SERVER_NAME").ToLower = "localhost" Then Return True
        Dim lic As String = License.GetActivationStatus(Constant.SKU).Edition
        If lic = "Professional" Then Return True

        ' Standard or blank editions allow the seven listed names, and every other edition allows
        ' only Html Slideshow. Example: Standard with Highslide returns True, while Standard with
        ' a name outside the list returns False.
        If lic = "Standard" Or lic = "" Then
            If name = "UMG Classic" Or _
                name = "Headline" Or _
                name = "SmoothGallery" Or _
                name = "Html Slideshow" Or _
                name = "Highslide" Or _
                name = "PhotoStack" Or _
                name = "CloudCarousel" Then
                Return True
            Else
                Return False
            End If
        Else 'Free 
            If name = "Html Slideshow" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Protected ReadOnly Property Presentations() As Hashtable
        Get
            ' On first use, builds a table of all presentations keyed by ItemId and keeps it in
            ' DataCache. Looking up an unknown id later returns Nothing, and a duplicate ItemId
            ' would make Hashtable.Add throw while the table is built.
            Dim cacheKey As String = "UPGPresentations"
            Dim ht As Object = DataCache.GetCache(cacheKey)
            If ht Is Nothing Then
                Dim table As Hashtable
                Dim ar As ArrayList = PresentationController.List
                table = New Hashtable
                Dim te As PresentationInfo
                For idx As Integer = 0 To ar.Count - 1
                    te = CType(ar(idx), PresentationInfo)
                    table.Add(te.ItemId, te)
                Next
                DataCache.SetCache(cacheKey, table)
                Return table
            Else
                Return CType(ht, Hashtable)
            End If
        End Get
    End Property

    Protected ReadOnly Property GlbPreferedPresentation() As PresentationInfo
        Get
            ' The module-wide setting holds a presentation id. An unknown id, or a presentation
            ' the license does not allow, yields Nothing.
            Dim presentationId As Integer = Utility.SafeParse(Me.UPGSetting(UPGSettingKey_String.PreferedPresentation))
            Dim pi As PresentationInfo = Me.Presentations(presentationId)
            If pi Is Nothing Then Return Nothing
            If IsValidPresentation(pi.Name) Then
                Return pi
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property PreferedPresentation(ByVal userId As Integer) As PresentationInfo
        Get
            ' A licensed presentation name in the Presentation query value wins outright, matched
            ' against each cached presentation's Name. Without one, resolution moves on to the
            ' per-user and module-wide settings below.
            Dim p As String = Request.QueryString("Presentation")
            If p <> "" AndAlso IsValidPresentation(p) Then
                For Each de As DictionaryEntry In Me.Presentations
                    Dim pi0 As PresentationInfo = CType(de.Value, PresentationInfo)
                    If pi0.Name = p Then Return pi0
                Next
            End If

            'First try the user's own preference (personal gallery)
            Dim pi1 As PresentationInfo = Nothing
            If Me.GalleryMode = RunMode.PersonalGallery Then
                Dim presentationId As Integer = Utility.SafeParse(UPGSetting(UPGSettingKey_String.PreferedPresentation.ToString & Me.UserKeyId.ToString))
                If presentationId > 0 Then
                    Dim pi As PresentationInfo = CType(Me.Presentations(presentationId), PresentationInfo)
                    If pi IsNot Nothing Then
                        If IsValidPresentation(pi.Name) Then
                            pi1 = pi
                        End If
                    End If
                End If
            End If

            'If the user didnt select a presentation for his photo album, try the system default
            If pi1 Is Nothing Then
                pi1 = Me.GlbPreferedPresentation
            End If

            ' When a licensed FallbackChoice is configured and the client is an iPhone or iPad,
            ' the fallback presentation replaces the chosen one unless that choice exists and its
            ' Category is Html. Example: on an iPad with a non-Html pi1, the FallbackChoice
            ' presentation is returned; with an Html-category pi1, pi1 is kept.
            Dim fallbackChoice As String = UPGSetting("FallbackChoice")
            If IsValidPresentation(fallbackChoice) Then
                If IsClientSupportsFlash() = False AndAlso (pi1 Is Nothing OrElse pi1.Category <> "Html") Then
                    For Each de As DictionaryEntry In Me.Presentations
                        Dim pi As PresentationInfo = CType(de.Value, PresentationInfo)
                        If pi.Name = fallbackChoice Then Return pi
                    Next
                End If
            End If
            Return pi1
        End Get
    End Property

    Public ReadOnly Property Html5UserAgents() As ArrayList
        Get
            Dim aryUserAgents As New ArrayList
            ' Reads the text file on every access, since nothing here caches it. It splits on both
            ' CR and LF characters and drops the empty entries that a CRLF line ending leaves
            ' between them.
            Dim agentString As String = Utility.ReadText(HttpContext.Current.Server.MapPath("~/DesktopModules/UltraMediaGallery/Texts/Html5UserAgents.txt"))
            Dim agents() As String = agentString.Split(vbCrLf.ToCharArray)
            For idx As Integer = 0 To agents.Length - 1
                If agents(idx) <> "" Then aryUserAgents.Add(agents(idx))
            Next
            Return aryUserAgents
        End Get
    End Property

    Public ReadOnly Property UseHtml5() As Boolean
        Get

            Dim agentList As ArrayList = Html5UserAgents
            Dim userAgent As String = Request.ServerVariables("HTTP_USER_AGENT")
            If userAgent Is Nothing Then userAgent = ""
            ' A line of * enables HTML5 for every client. Otherwise any listed entry found as a
            ' case-sensitive substring of the user agent enables it, and a missing user agent is
            ' treated as empty.
            If agentList.Contains("*") Then
                Return True
            End If
            For idx As Integer = 0 To agentList.Count - 1
                If userAgent.IndexOf(CStr(agentList(idx))) >= 0 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds a localized, slash-separated description of the enabled media kinds. Each kind is
    ''' included unless its setting text is exactly False, so an absent or any other value counts as
    ''' enabled.
    ''' </summary>
    Public Function GetSupportedMedias() As String
        Dim ret As String = ""

        If Me.UPGSetting(UPGSettingKey_Boolean.SupportImages.ToString) <> "False" Then
            ret &= Localize("images")
        End If

        If Me.UPGSetting(UPGSettingKey_Boolean.SupportVideos.ToString) <> "False" Then
            If ret <> "" Then ret &= " / "
            ' With UVGIntegration on, the broader allvideos text is used instead of videos.
            If Me.UPGSetting(UPGSettingKey_Boolean.UVGIntegration) = True Then
                ret &= Localize("allvideos")
            Else
                ret &= Localize("videos")
            End If
        End If

        If Me.UPGSetting(UPGSettingKey_Boolean.SupportAudios.ToString) <> "False" Then
            If ret <> "" Then ret &= " / "
            ret &= Localize("audios")
        End If

        If Me.UPGSetting(UPGSettingKey_Boolean.SupportFlashs.ToString) <> "False" Then
            If ret <> "" Then ret &= " / "
            ret &= Localize("flashs")
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Joins the enabled patterns into one comma list, then splits it on commas, so every element
    ''' after the first keeps a leading space. Example: images plus audio gives *.jpg first and then
    ''' entries such as " *.mp3". With nothing enabled, the result is a single empty string.
    ''' </summary>
    Public Function GetSupportedMediaExtensions() As String()
        Dim ret As String = ""
        If Me.UPGSetting(UPGSettingKey_Boolean.SupportImages) = True Then
            ret &= "*.jpg, *.jpeg, *.jpe, *.gif, *.png, *.tif"
        End If
        If Me.UPGSetting(UPGSettingKey_Boolean.SupportVideos) = True Then
            If ret <> "" Then ret &= ", "
            ret &= "*.mp4, *.flv, *.m4v"
            If Me.UPGSetting(UPGSettingKey_Boolean.UVGIntegration) = True Then
                If ret <> "" Then ret &= ", "
                ' Extended video support adds the shared list of other video patterns after the
                ' three base video patterns.
                ret &= Constant.ALLOTHERVIDEOFORMATS
            End If
        End If
        If Me.UPGSetting(UPGSettingKey_Boolean.SupportAudios) = True Then
            If ret <> "" Then ret &= ", "
            ret &= "*.mp3"
        End If
        If Me.UPGSetting(UPGSettingKey_Boolean.SupportFlashs) = True Then
            If ret <> "" Then ret &= ", "
            ret &= "*.swf"
        End If
        Return ret.Split(","c)
    End Function
End Class
