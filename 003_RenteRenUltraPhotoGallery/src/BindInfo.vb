' Serializable pair of display text and value strings that holds one item, such as a list entry's
' caption together with its key.
Imports System.Web.UI.WebControls
Imports System.Web.UI

Imports System.Xml.Serialization

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

<Serializable()> Public Class BindInfo
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets both properties in one call, while the parameterless constructor leaves both Nothing.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal value As String)
        Me.Text = text
        Me.Value = value
    End Sub

    Private _text As String
    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property

    Private _value As String
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            _value = Value
        End Set
    End Property
End Class
