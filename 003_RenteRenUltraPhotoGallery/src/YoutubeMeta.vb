''' <summary>
''' Holds a video's title, description, tags and thumbnail as strings, visible only inside this
''' assembly. Each property stores and returns its value unchanged, with no validation.
''' </summary>
Friend Class YoutubeMeta

    Private _title As String
    Private _description As String
    Private _tags As String
    Private _thumbnail As String

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' Tags is a single string rather than a list; nothing shown here splits it.
    ''' </summary>
    Public Property Tags() As String
        Get
            Return _tags
        End Get
        Set(ByVal value As String)
            _tags = value
        End Set
    End Property

    Public Property Thumbnail() As String
        Get
            Return _thumbnail
        End Get
        Set(ByVal value As String)
            _thumbnail = value
        End Set
    End Property

End Class
