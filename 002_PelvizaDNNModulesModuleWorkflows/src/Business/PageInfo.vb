' Holds one page's IDs, title, text and sort position as a serializable data object, plus a key
' derived from its three IDs.
Imports System.Xml.Serialization

Namespace Business

    <Serializable()> Public Class PageInfo

#Region "Private Members"

        ''' <summary>
        ''' All IDs and SortOrder start at -1 and both strings start empty rather than Nothing,
        ''' until a caller assigns them.
        ''' </summary>
        Private _pageID As Integer = -1
        Private _ModuleId As Integer = -1
        Private _ContentId As Integer = -1
        Private _title As String = ""
        Private _pageText As String = ""
        Private _sortOrder As Integer = -1

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' The key is computed on each read and never stored, and XmlIgnore keeps it out of XML
        ''' output. ModuleId 12, ContentId 7 and PageID 3 give "12;7;3".
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property AccessKey() As String
            Get
                Return ModuleId & ";" & ContentId & ";" & PageID
            End Get
        End Property

        Public Property PageID() As Integer
            Get
                Return _pageID
            End Get
            Set(ByVal value As Integer)
                _pageID = value
            End Set
        End Property

        Public Property ModuleId() As Integer
            Get
                Return _ModuleId
            End Get
            Set(ByVal Value As Integer)
                _ModuleId = Value
            End Set
        End Property

        Public Property ContentId() As Integer
            Get
                Return _ContentId
            End Get
            Set(ByVal value As Integer)
                _ContentId = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return _title
            End Get
            Set(ByVal Value As String)
                _title = Value
            End Set
        End Property

        Public Property PageText() As String
            Get
                Return _pageText
            End Get
            Set(ByVal value As String)
                _pageText = value
            End Set
        End Property

        ''' <summary>
        ''' This is the only value PageController.PageInfoComparer compares, so it decides both the
        ''' key order and key uniqueness in GetPageContents.
        ''' </summary>
        Public Property SortOrder() As Integer
            Get
                Return _sortOrder
            End Get
            Set(ByVal Value As Integer)
                _sortOrder = Value
            End Set
        End Property

#End Region

    End Class

End Namespace
