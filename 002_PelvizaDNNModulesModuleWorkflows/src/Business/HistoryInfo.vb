Namespace Business

    ''' <summary>
    ''' One entry of a module's or a page's workflow history. An empty entry (no history) has
    ''' HistoryId 0 and StatusID 0.
    ''' </summary>
    Public Class HistoryInfo

        ''' <summary>
        ''' Left at 0 unless set, which is the HistoryId of the empty entry the summary describes.
        ''' </summary>
        Private _HistoryId As Integer
        ''' <summary>
        ''' Never initialized, so an entry whose date was not set reads DateTime.MinValue.
        ''' </summary>
        Private _UpdatedDate As DateTime
        ''' <summary>
        ''' Starts at -1, unlike the other fields, so an entry whose user was never set reads -1 and
        ''' not 0.
        ''' </summary>
        Private _UserID As Integer = -1
        ''' <summary>
        ''' Not initialized, so it holds the enum's zero value, the StatusID 0 of an empty entry.
        ''' </summary>
        Private _StatusID As StatusType

        Public Property HistoryId() As Integer
            Get
                Return _HistoryId
            End Get
            Set(ByVal value As Integer)
                _HistoryId = value
            End Set
        End Property

        Public Property UpdatedDate() As DateTime
            Get
                Return _UpdatedDate
            End Get
            Set(ByVal value As DateTime)
                _UpdatedDate = value
            End Set
        End Property

        Public Property UserID() As Integer
            Get
                Return _UserID
            End Get
            Set(ByVal value As Integer)
                _UserID = value
            End Set
        End Property

        Public Property StatusID() As StatusType
            Get
                Return _StatusID
            End Get
            Set(ByVal value As StatusType)
                _StatusID = value
            End Set
        End Property

    End Class

End Namespace
