Imports Pelviza.ComponentModel
Imports Pelviza.Services
Imports System.ComponentModel
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports System.Web.UI
Imports DotNetNuke.Services.Localization
Imports System.Xml.Serialization
Imports Pelviza.DNN.Services
Imports Pelviza.DNN

Namespace Settings

    ''' <summary>
    ''' Per-instance wrapper options covering the linked workflow module, localization, categories,
    ''' blog reactions and edit mode.
    ''' </summary>
    Public Class WrapperSettings

#Region " Properties "

        ''' <summary>
        ''' Holds the options for one wrapper instance as read/write properties over private fields,
        ''' and the field initializers supply the defaults that XML loading overwrites only for the
        ''' elements it finds. Unset ids follow two conventions: the module and definition ids start
        ''' at Null.NullInteger, while the four blog ids start at 0. LocaleName is the only computed
        ''' member; on every read it combines IsLocalized, LocaleCode and the enabled locales, and
        ''' it is never stored. No setter checks its value.
        ''' </summary>
        Private _ApplyTokenReplace As Boolean

        ''' <summary>
        ''' Null.NullInteger marks ids that are not chosen yet.
        ''' </summary>
        Private _ModuleDefId As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
        Private _CategoriesModuleId As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
        Private _IsLocalized As Boolean = False
        ''' <summary>
        ''' Read by LocaleName only while IsLocalized is True.
        ''' </summary>
        Private _LocaleCode As String = "en-US"
        ''' <summary>
        ''' Starts as an empty ContentInfo, so reads return Nothing only if a caller sets Nothing.
        ''' </summary>
        Private _WrapperContent As ContentInfo = New ContentInfo

        ''' <summary>
        ''' Starts at Null.NullInteger like the ids above, so a fresh instance reports no workflow
        ''' module rather than module id 0.
        ''' </summary>
        Private _WorkflowModuleId As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
        Private _EditContentMode As EditContentMode = EditContentMode.EditModule

        Private _LocalizedInstanceIds As New SerializableDictionary(Of String, Integer)

        ''' <summary>
        ''' IsModerated and AllowFallBack are the only Boolean options in this class that start
        ''' True; every other Boolean option starts False.
        ''' </summary>
        Private _IsModerated As Boolean = True

        Private _IsCategoriesEnabled As Boolean = False
        Private _IsSatusVisible As Boolean = False

        ''' <summary>
        ''' Nothing here checks CanReactOnBlog before the blog ids are read or written, so those ids
        ''' keep their values while it is False.
        ''' </summary>
        Private _CanReactOnBlog As Boolean = False
        ''' <summary>
        ''' These four blog ids default to 0, not Null.NullInteger, so an unset check for them must
        ''' compare with 0.
        ''' </summary>
        Private _BlogTabId As Integer
        Private _BlogModId As Integer
        Private _BlogViewTabId As Integer
        Private _BlogViewModId As Integer

        Private _CanLinkContent As Boolean = False
        Private _AllowFallBack As Boolean = True

        Property ApplyTokenReplace() As Boolean
            Get
                Return _ApplyTokenReplace
            End Get
            Set(ByVal Value As Boolean)
                _ApplyTokenReplace = Value
            End Set
        End Property

        Property CategoriesModuleId() As Integer
            Get
                Return _CategoriesModuleId
            End Get
            Set(ByVal Value As Integer)
                _CategoriesModuleId = Value
            End Set
        End Property

        Property ModuleDefId() As Integer
            Get
                Return _ModuleDefId
            End Get
            Set(ByVal Value As Integer)
                _ModuleDefId = Value
            End Set
        End Property

        Property IsLocalized() As Boolean
            Get
                Return _IsLocalized
            End Get
            Set(ByVal Value As Boolean)
                _IsLocalized = Value
            End Set
        End Property

        ''' <summary>
        ''' Computed and not serialized. It uses LocaleCode only when IsLocalized is True, otherwise
        ''' the portal default language. Either code must be among the enabled locales or the lookup
        ''' fails.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property LocaleName() As String
            Get
                If Me.IsLocalized Then
                    ' Looks up LocaleCode in the enabled-locale dictionary, which is fetched again
                    ' on each read; for example, the default "en-US" returns the Text of that
                    ' entry.
                    Return Localization.GetEnabledLocales()(Me.LocaleCode).Text
                Else
                    ' Uses NukeHelper.PortalSettings, since this class has no portal property, so
                    ' the default language comes from whichever portal NukeHelper resolves at the
                    ' time of the read.
                    Return Localization.GetEnabledLocales()(NukeHelper.PortalSettings.DefaultLanguage).Text
                End If
            End Get
        End Property

        Property LocaleCode() As String
            Get
                Return _LocaleCode
            End Get
            Set(ByVal Value As String)
                _LocaleCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the held instance itself, so changes to its members change these settings
        ''' without any call to the setter.
        ''' </summary>
        Property WrapperContent() As ContentInfo
            Get
                Return _WrapperContent
            End Get
            Set(ByVal Value As ContentInfo)
                _WrapperContent = Value
            End Set
        End Property

        ''' <summary>
        ''' Set independently of ModuleDefId and CategoriesModuleId; nothing here keeps the three
        ''' ids consistent with each other.
        ''' </summary>
        Property WorkflowModuleId() As Integer
            Get
                Return _WorkflowModuleId
            End Get
            Set(ByVal Value As Integer)
                _WorkflowModuleId = Value
            End Set
        End Property

        Property EditContentMode() As EditContentMode
            Get
                Return _EditContentMode
            End Get
            Set(ByVal Value As EditContentMode)
                _EditContentMode = Value
            End Set
        End Property

        Property IsModerated() As Boolean
            Get
                Return _IsModerated
            End Get
            Set(ByVal value As Boolean)
                _IsModerated = value
            End Set
        End Property

        Property IsCategoriesEnabled() As Boolean
            Get
                Return _IsCategoriesEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsCategoriesEnabled = Value
            End Set
        End Property


        Property IsSatusVisible() As Boolean
            Get
                Return _IsSatusVisible
            End Get
            Set(ByVal Value As Boolean)
                _IsSatusVisible = Value
            End Set
        End Property

        Property CanReactOnBlog() As Boolean
            Get
                Return _CanReactOnBlog
            End Get
            Set(ByVal Value As Boolean)
                _CanReactOnBlog = Value
            End Set
        End Property

        Property BlogTabId() As Integer
            Get
                Return _BlogTabId
            End Get
            Set(ByVal Value As Integer)
                _BlogTabId = Value
            End Set
        End Property

        Property BlogModId() As Integer
            Get
                Return _BlogModId
            End Get
            Set(ByVal Value As Integer)
                _BlogModId = Value
            End Set
        End Property

        Property BlogViewTabId() As Integer
            Get
                Return _BlogViewTabId
            End Get
            Set(ByVal Value As Integer)
                _BlogViewTabId = Value
            End Set
        End Property

        Property BlogViewModId() As Integer
            Get
                Return _BlogViewModId
            End Get
            Set(ByVal Value As Integer)
                _BlogViewModId = Value
            End Set
        End Property

        Property CanLinkContent() As Boolean
            Get
                Return _CanLinkContent
            End Get
            Set(ByVal Value As Boolean)
                _CanLinkContent = Value
            End Set
        End Property

        ''' <summary>
        ''' If the XML has no AllowFallBack element, the initializer's True stays in place after
        ''' loading. By contrast, a missing ApplyTokenReplace has no initializer and reads False.
        ''' </summary>
        Property AllowFallBack() As Boolean
            Get
                Return _AllowFallBack
            End Get
            Set(ByVal Value As Boolean)
                _AllowFallBack = Value
            End Set
        End Property
#End Region

    End Class

End Namespace
