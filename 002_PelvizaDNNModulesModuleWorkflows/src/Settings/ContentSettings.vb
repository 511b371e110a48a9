Imports Pelviza.ComponentModel
Imports Pelviza.Services
Imports System.ComponentModel
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports System.Web.UI
Imports DotNetNuke.Services.Localization
Imports System.Xml.Serialization
Imports Pelviza.DNN.Services
Imports Pelviza.DNN
Imports Pelviza.Business.Filters
Imports DotNetNuke.Common.Utilities

Namespace Settings

    ''' <summary>
    ''' Per-module display and content options, stored as XML. Properties marked XmlIgnore are
    ''' computed on each read and never stored.
    ''' </summary>
    Public Class ContentSettings


#Region " Properties "
        ''' <summary>
        ''' Holds one module's display and content options as plain read/write properties over
        ''' private fields, and the field initializers act as the defaults. During XML loading a
        ''' fresh instance is built first, so every initializer runs, and only the values found in
        ''' the stored XML then overwrite them. Options missing from older stored XML therefore keep
        ''' these defaults. The two XmlIgnore members call back into DotNetNuke on each access, and
        ''' the _ServerTimeZone initializer goes through one of them. No setter checks or converts
        ''' its value.
        ''' </summary>
        Private _PageSize As Integer = 10
        Private _IsImagesEnabled As Boolean = True
        Private _IsCommentsEnabled As Boolean = True
        Private _IsRatingsEnabled As Boolean = True
        Private _IsRateable As Boolean = True
        Private _IsCommentsAnonymous As Boolean = True
        Private _IsSyndicationEnabled As Boolean = True
        Private _IsSyndicationHtmlEnabled As Boolean = False
        Private _IsNotificationPingEnabled As Boolean = False
        Private _IsAutoTrackbackEnabled As Boolean = True
        Private _IsIncomingTrackbackEnabled As Boolean = True
        Private _LaunchLinks As Boolean = False
        ''' <summary>
        ''' All is the default match mode; the setter accepts any ScopeOperator value, including
        ''' numbers outside its defined members, because nothing here checks it.
        ''' </summary>
        Private _MatchOperator As ScopeOperator = ScopeOperator.All
        Private _DisplayMode As DisplayType = DisplayType.UserName
        ''' <summary>
        ''' TemplatePath inserts this value as the folder name between the templates root and the
        ''' trailing slash, so changing it changes every later TemplatePath read.
        ''' </summary>
        Private _Template As String = "Default"
        Private _EnableSEOTitle As Boolean = True
        ''' <summary>
        ''' The bracketed tokens are stored literally and nothing in this class substitutes them;
        ''' the string is kept even while EnableSEOTitle is False.
        ''' </summary>
        Private _SEOTitle As String = "[ARTICLETITLE] > [SITETITLE] > [PAGETITLE]"
        ''' <summary>
        ''' These are strings, so CSS-style values such as "100%" can be kept. The height default
        ''' carries no unit.
        ''' </summary>
        Private _TextEditorWidth As String = "100%"
        Private _TextEditorHeight As String = "400"
        ''' <summary>
        ''' Read from the current portal when the object is constructed, so construction needs
        ''' portal settings. Later changes to the portal offset are not picked up.
        ''' </summary>
        Private _ServerTimeZone As Integer = PortalSettings.TimeZoneOffset
        ''' <summary>
        ''' Null.NullInteger marks "not set" for MaxItems and Author, so test against it rather than
        ''' zero.
        ''' </summary>
        Private _Maxitems As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
        Private _Author As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
        ''' <summary>
        ''' SerializableDictionary is used because a plain Dictionary cannot go through
        ''' XmlSerializer.
        ''' </summary>
        Private _ModuleContents As SerializableDictionary(Of Integer, List(Of Integer)) = New SerializableDictionary(Of Integer, List(Of Integer))
        ''' <summary>
        ''' Starts as an empty dictionary rather than Nothing, so reads on a fresh instance need no
        ''' null check unless a caller assigns Nothing.
        ''' </summary>
        Private _ContentsInfosList As SerializableDictionary(Of Integer, ContentInfo) = New SerializableDictionary(Of Integer, ContentInfo)

        ''' <summary>
        ''' Returns the live dictionary and not a copy, so callers that add, remove or change lists
        ''' edit this settings object directly; the setter also accepts Nothing and replaces the
        ''' initial empty dictionary.
        ''' </summary>
        Property ModuleContents() As SerializableDictionary(Of Integer, List(Of Integer))
            Get
                Return _ModuleContents
            End Get
            Set(ByVal value As SerializableDictionary(Of Integer, List(Of Integer)))
                Me._ModuleContents = value
            End Set
        End Property

        ''' <summary>
        ''' Marked Obsolete, so any use of this property raises a build warning, but it still reads
        ''' and writes its backing dictionary normally.
        ''' </summary>
        <Obsolete()>
        Property ContentsInfosList() As SerializableDictionary(Of Integer, ContentInfo)
            Get
                Return Me._ContentsInfosList
            End Get
            Set(ByVal value As SerializableDictionary(Of Integer, ContentInfo))
                Me._ContentsInfosList = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at 10; the setter keeps 0 or negative values unchanged, so code that pages by
        ''' PageSize must guard those values itself.
        ''' </summary>
        Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal Value As Integer)
                _PageSize = Value
            End Set
        End Property

        Property IsImagesEnabled() As Boolean
            Get
                Return _IsImagesEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsImagesEnabled = Value
            End Set
        End Property

        Property IsCommentsEnabled() As Boolean
            Get
                Return _IsCommentsEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsCommentsEnabled = Value
            End Set
        End Property
        Property IsRatingsEnabled() As Boolean
            Get
                Return _IsRatingsEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsRatingsEnabled = Value
            End Set
        End Property
        ''' <summary>
        ''' Stored independently of IsRatingsEnabled, and neither setter touches the other, so all
        ''' four True/False combinations can be saved.
        ''' </summary>
        Property IsRateable() As Boolean
            Get
                Return _IsRateable
            End Get
            Set(ByVal Value As Boolean)
                _IsRateable = Value
            End Set
        End Property
        Property IsCommentsAnonymous() As Boolean
            Get
                Return _IsCommentsAnonymous
            End Get
            Set(ByVal Value As Boolean)
                _IsCommentsAnonymous = Value
            End Set
        End Property

        Property IsSyndicationEnabled() As Boolean
            Get
                Return _IsSyndicationEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsSyndicationEnabled = Value
            End Set
        End Property

        Property IsSyndicationHtmlEnabled() As Boolean
            Get
                Return _IsSyndicationHtmlEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsSyndicationHtmlEnabled = Value
            End Set
        End Property

        Property IsNotificationPingEnabled() As Boolean
            Get
                Return _IsNotificationPingEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsNotificationPingEnabled = Value
            End Set
        End Property

        Property IsAutoTrackbackEnabled() As Boolean
            Get
                Return _IsAutoTrackbackEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsAutoTrackbackEnabled = Value
            End Set
        End Property

        Property IsIncomingTrackbackEnabled() As Boolean
            Get
                Return _IsIncomingTrackbackEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsIncomingTrackbackEnabled = Value
            End Set
        End Property

        Property LaunchLinks() As Boolean
            Get
                Return _LaunchLinks
            End Get
            Set(ByVal Value As Boolean)
                _LaunchLinks = Value
            End Set
        End Property

        Property MatchOperator() As ScopeOperator
            Get
                Return _MatchOperator
            End Get
            Set(ByVal Value As ScopeOperator)
                _MatchOperator = Value
            End Set
        End Property

        Property DisplayMode() As DisplayType
            Get
                Return _DisplayMode
            End Get
            Set(ByVal Value As DisplayType)
                _DisplayMode = Value
            End Set
        End Property

        Property EnableSEOTitle() As Boolean
            Get
                Return _EnableSEOTitle
            End Get
            Set(ByVal Value As Boolean)
                _EnableSEOTitle = Value
            End Set
        End Property

        Property SEOTitle() As String
            Get
                Return _SEOTitle
            End Get
            Set(ByVal Value As String)
                _SEOTitle = Value
            End Set
        End Property

        Property Template() As String
            Get
                Return _Template
            End Get
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Property TextEditorWidth() As String
            Get
                Return _TextEditorWidth
            End Get
            Set(ByVal Value As String)
                _TextEditorWidth = Value
            End Set
        End Property

        Property TextEditorHeight() As String
            Get
                Return _TextEditorHeight
            End Get
            Set(ByVal Value As String)
                _TextEditorHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the offset captured at construction, or the stored XML value, which replaces the
        ''' captured one after loading; setting it never writes back to the portal.
        ''' </summary>
        Property ServerTimeZone() As Integer
            Get
                Return _ServerTimeZone
            End Get
            Set(ByVal Value As Integer)
                _ServerTimeZone = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the raw field, so an object loaded from XML that has no MaxItems
        ''' element still reads Null.NullInteger here.
        ''' </summary>
        Property MaxItems() As Integer
            Get
                Return _Maxitems
            End Get
            Set(ByVal Value As Integer)
                _Maxitems = Value
            End Set
        End Property

        Property Author() As Integer
            Get
                Return _Author
            End Get
            Set(ByVal Value As Integer)
                _Author = Value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt on every read from the portal home directory and Template. Example: Template
        ''' "Default" gives HomeDirectoryMapPath followed by "ModuleWorflows/Templates/Default/".
        ''' The trailing slash lets callers append a file name directly.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property TemplatePath() As String
            Get
                ' If Template is Nothing, VB string concatenation treats it as empty and the
                ' result ends in "Templates//"; nothing here checks that the folder exists.
                Return PortalSettings.HomeDirectoryMapPath & "ModuleWorflows/Templates/" & Template & "/"
            End Get
        End Property

        ''' <summary>
        ''' Fetched from DotNetNuke on every read, so it follows the current request's portal. It is
        ''' not stored with the settings.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property PortalSettings() As DotNetNuke.Entities.Portals.PortalSettings
            Get
                ' TemplatePath and the _ServerTimeZone initializer both read this property, so
                ' each of them sees whichever portal DotNetNuke reports at the moment of that
                ' read.
                Return DotNetNuke.Common.Globals.GetPortalSettings()
            End Get
        End Property

#End Region

    End Class

End Namespace
