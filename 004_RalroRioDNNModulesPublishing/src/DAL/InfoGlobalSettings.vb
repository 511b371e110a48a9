' Holds one name-value setting scoped to a portal, with its own row ID. Both name and value are
' strings, so any typed setting must be converted by whoever reads it. No member checks input, and
' the class does not inherit InfoObjectBase.
Namespace DAL

    Public Class InfoGlobalSettings

        Private _SettingID As Integer
        Private _PortalID As Integer
        Private _SettingName As String
        Private _SettingValue As String

        Public Property SettingID() As Integer
            Get
                Return _SettingID
            End Get
            Set(ByVal Value As Integer)
                _SettingID = Value
            End Set
        End Property

        Public Property PortalID() As Integer
            Get
                Return _PortalID
            End Get
            Set(ByVal Value As Integer)
                _PortalID = Value
            End Set
        End Property

        ''' <summary>
        ''' Nothing here enforces case rules or one entry per name per portal.
        ''' </summary>
        Public Property SettingName() As String
            Get
                Return _SettingName
            End Get
            Set(ByVal Value As String)
                _SettingName = Value
            End Set
        End Property

        Public Property SettingValue() As String
            Get
                Return _SettingValue
            End Get
            Set(ByVal Value As String)
                _SettingValue = Value
            End Set
        End Property

    End Class

End Namespace
