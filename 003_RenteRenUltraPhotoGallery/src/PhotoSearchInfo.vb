''' <summary>
''' Extends a photo record with the containing album's title and description, a module id and a tab
''' id. AlbumDescription reads like PhotoInfo.Description: Nothing or empty gives "", and CRLF line
''' breaks come back as LF.
''' </summary>
Public Class PhotoSearchInfo
    Inherits PhotoInfo

    Private _albumTitle As String
    Public Property AlbumTitle() As String
        Get
            Return _albumTitle
        End Get
        Set(ByVal Value As String)
            _albumTitle = Value
        End Set
    End Property

    Private _albumDescription As String
    Public Property AlbumDescription() As String
        Get
            If (_albumDescription <> "") Then
                Return _albumDescription.Replace(Chr(13) & Chr(10), Chr(10))
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            _albumDescription = Value
        End Set
    End Property

    Private _moduleId As Integer
    Public Property ModuleId() As Integer
        Get
            Return _moduleId
        End Get
        Set(ByVal Value As Integer)
            _moduleId = Value
        End Set
    End Property

    Private _tabId As Integer
    Public Property TabId() As Integer
        Get
            Return _tabId
        End Get
        Set(ByVal Value As Integer)
            _tabId = Value
        End Set
    End Property

End Class
