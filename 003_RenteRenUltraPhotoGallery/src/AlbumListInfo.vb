Imports System.Xml.Serialization
Imports DotNetNuke

#Region " BookmarksInfo Class "

''' <summary>
''' Instances serialize to an XML root element named Album, whose content is the albums array below.
''' </summary>
<Serializable(), XmlRoot("Album")> _
Public Class AlbumListInfo

#Region " Private Members "

    Private _moduleId As Integer
    ''' <summary>
    ''' Neither constructor sets the list, so it stays Nothing until assigned or deserialized.
    ''' </summary>
    Private _albums As List(Of AlbumInfo)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' A parameterless constructor lets XmlSerializer create instances while reading XML.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal ModuleId As Integer)
        _moduleId = ModuleId
    End Sub


#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Excluded from the XML, so the module id is supplied only through the constructor or this
    ''' setter.
    ''' </summary>
    <XmlIgnore()> _
    Public Property ModuleId() As Integer
        Get
            Return _moduleId
        End Get
        Set(ByVal Value As Integer)
            _moduleId = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as an albums element holding one album element per entry.
    ''' </summary>
    <XmlArray("albums"), XmlArrayItem("album")> _
    Public Property Albums() As List(Of AlbumInfo)
        Get
            Return _albums
        End Get
        Set(ByVal Value As List(Of AlbumInfo))
            _albums = Value
        End Set
    End Property
#End Region

End Class

#End Region
