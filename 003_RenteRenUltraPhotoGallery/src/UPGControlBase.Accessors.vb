' Accessors of UPGControlBase that its subclasses call: other names of the typed UPGSetting indexers
' (so typed reads return the stored value or the default, and writes are saved), the settings holder
' and the provider of the current presentation.
Partial Public Class UPGControlBase

    Public Property Item(ByVal key As String) As String
        Get
            Return UPGSetting(key)
        End Get
        Set(ByVal value As String)
            UPGSetting(key) = value
        End Set
    End Property

    Public Property Item(ByVal key As UPGSettingKey_String) As String
        Get
            Return UPGSetting(key)
        End Get
        Set(ByVal value As String)
            UPGSetting(key) = value
        End Set
    End Property

    Public Property Item(ByVal key As UPGSettingKey_Int) As Integer
        Get
            Return UPGSetting(key)
        End Get
        Set(ByVal value As Integer)
            UPGSetting(key) = value
        End Set
    End Property

    Public Property Item(ByVal key As UPGSettingKey_Boolean) As Boolean
        Get
            Return UPGSetting(key)
        End Get
        Set(ByVal value As Boolean)
            UPGSetting(key) = value
        End Set
    End Property

    Public Overloads Property Setting(ByVal key As UPGSettingKey_String) As String
        Get
            Return UPGSetting(key)
        End Get
        Set(ByVal value As String)
            UPGSetting(key) = value
        End Set
    End Property

    Public Overloads Property Setting(ByVal key As UPGSettingKey_Boolean) As Boolean
        Get
            Return UPGSetting(key)
        End Get
        Set(ByVal value As Boolean)
            UPGSetting(key) = value
        End Set
    End Property

    Public Overloads ReadOnly Property Settings(ByVal key As UPGSettingKey_Int) As Integer
        Get
            Return UPGSetting(key)
        End Get
    End Property

    Public Overloads ReadOnly Property Settings(ByVal key As UPGSettingKey_Boolean) As Boolean
        Get
            Return UPGSetting(key)
        End Get
    End Property

    ''' <summary>A setting of the gallery as a whole (the presentations add the user's id to the key in a personal gallery).</summary>
    Public Property ModuleUserSetting(ByVal key As String) As String
        Get
            Return UPGSetting(key)
        End Get
        Set(ByVal value As String)
            UPGSetting(key) = value
        End Set
    End Property

    ''' <summary>The module whose settings Config writes.</summary>
    Public ReadOnly Property SettingsInfo() As DotNetNuke.Entities.Modules.ModuleInfo
        Get
            Return ModuleConfiguration
        End Get
    End Property

    Private _config As ModuleConfig
    ''' <summary>The module's settings, read with their defaults.</summary>
    Public ReadOnly Property Config() As ModuleConfig
        Get
            If _config Is Nothing Then _config = New ModuleConfig(Me)
            Return _config
        End Get
    End Property

    ''' <summary>The provider of the presentation the gallery shows.</summary>
    Public ReadOnly Property PresentationProvider() As Presentation.PresentationProvider
        Get
            Return PreferedPresentation(UserId).ProviderInstance
        End Get
    End Property

End Class

''' <summary>A gallery module's settings by key: the stored value, else the default from the defaults file.</summary>
Public Class ModuleConfig
    Private ReadOnly _control As UPGControlBase

    Public Sub New(ByVal control As UPGControlBase)
        _control = control
    End Sub

    ''' <summary>The setting named by the key (an enum member or a string); Integer keys give an Integer.</summary>
    Public Function GetSetting(ByVal key As Object) As Object
        If TypeOf key Is UPGSettingKey_Int Then Return _control.UPGSetting(CType(key, UPGSettingKey_Int))
        Return _control.UPGSetting(key.ToString())
    End Function

    Public Sub UpdateSetting(ByVal moduleInfo As DotNetNuke.Entities.Modules.ModuleInfo, ByVal key As Object, ByVal value As Object)
        Call New DotNetNuke.Entities.Modules.ModuleController().UpdateModuleSetting(moduleInfo.ModuleID, key.ToString(), Convert.ToString(value))
    End Sub
End Class
