' Serializable record of a message with a title and description, tied to a portal and a locale
' string and identified by MessageID. The properties only read and write their private fields, so
' a new instance has 0 for the IDs and Nothing for the strings until they are filled.
Imports System
Imports System.Web

Namespace DAL
''' <summary>
''' All five fields are Integer or String, so the whole object can go through .NET serialization.
''' </summary>
<System.Serializable()> _
Public Class InfoNotFoundMessage

#Region "Private Members"

    Private _MessageID As Integer
    Private _PortalID As Integer
    Private _Title As String
    Private _Description As String
    Private _Locale As String

#End Region

#Region "Properties"

    Public Property MessageID() As Integer
        Get
            Return _MessageID
        End Get
        Set(ByVal value As Integer)
            _MessageID = value
        End Set
    End Property

    Public Property PortalID() As Integer
        Get
            Return _PortalID
        End Get
        Set(ByVal value As Integer)
            _PortalID = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property Locale() As String
        Get
            Return _Locale
        End Get
        Set(ByVal value As String)
            _Locale = value
        End Set
    End Property

#End Region

End Class
End Namespace
