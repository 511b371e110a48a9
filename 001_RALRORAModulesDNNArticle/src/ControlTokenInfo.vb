''' <summary>
''' One enabled ControlTokenProviders.xml entry. Key selects the provider, Value is its token
''' pattern, and Provider is the type name.
''' </summary>
Public Class ControlTokenInfo
    Private _key As String
    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Private _value As String
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property
    Private _provider As String
    Public Property Provider() As String
        Get
            Return _provider
        End Get
        Set(ByVal value As String)
            _provider = value
        End Set
    End Property

End Class
