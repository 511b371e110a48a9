' Describes one file of a video as a serializable object linked to its video by VideoID. Besides
' path, file name and full file name, it records where the file lives through four independent
' flags: HostedLocally, HostedElsewhere with ExternalUrl, HostedAmazon with AmazonBucket and
' AmazonFileName, and HostedOtherServer, plus an EmbedCode string and an integer QualityType. The
' class itself only stores these values and does not keep the flags consistent, so any rule that
' exactly one is set must be kept by the code that fills it.
Imports System
Imports System.Web
Imports System.Xml.Serialization
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Namespace DAL
''' <summary>
''' Every field is an Integer, Boolean or String, so the whole object can go through .NET
''' serialization.
''' </summary>
<System.Serializable()> _
    Public Class InfoVideoFile

#Region "Private Members"
        Private _FileID As Integer
        Private _VideoID As Integer
        Private _Path As String
        Private _Filename As String
        Private _FullFilename As String
        ''' <summary>
        ''' All four hosting flags start False, so a new object reports no hosting location until
        ''' one is set.
        ''' </summary>
        Private _HostedLocally As Boolean
        Private _EmbedCode As String
        ''' <summary>
        ''' Setting this flag does not clear HostedLocally or the others; each setter touches only
        ''' its own field.
        ''' </summary>
        Private _HostedElsewhere As Boolean
        Private _ExternalUrl As String
        '**** Amazon ****
        Private _AmazonBucket As String
        Private _AmazonFileName As String
        Private _HostedAmazon As Boolean
        Private _HostedOtherServer As Boolean
        ''' <summary>
        ''' Stored as a plain Integer with no range check, starting at 0.
        ''' </summary>
        Private _QualityType As Integer
#End Region

#Region "Properties"

        Public Property FileID() As Integer
            Get
                Return _FileID
            End Get
            Set(ByVal value As Integer)
                _FileID = value
            End Set
        End Property

        Public Property VideoID() As Integer
            Get
                Return _VideoID
            End Get
            Set(ByVal value As Integer)
                _VideoID = value
            End Set
        End Property

        Public Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal value As String)
                _Path = value
            End Set
        End Property

        Public Property Filename() As String
            Get
                Return _Filename
            End Get
            Set(ByVal value As String)
                _Filename = value
            End Set
        End Property

        Public Property FullFilename() As String
            Get
                Return _FullFilename
            End Get
            Set(ByVal value As String)
                _FullFilename = value
            End Set
        End Property

        Public Property HostedLocally() As Boolean
            Get
                Return _HostedLocally
            End Get
            Set(ByVal value As Boolean)
                _HostedLocally = value
            End Set
        End Property

        Public Property EmbedCode() As String
            Get
                Return _EmbedCode
            End Get
            Set(ByVal value As String)
                _EmbedCode = value
            End Set
        End Property

        Public Property HostedElsewhere() As Boolean
            Get
                Return _HostedElsewhere
            End Get
            Set(ByVal value As Boolean)
                _HostedElsewhere = value
            End Set
        End Property

        Public Property ExternalUrl() As String
            Get
                Return _ExternalUrl
            End Get
            Set(ByVal value As String)
                _ExternalUrl = value
            End Set
        End Property

        '**** Amazon ****
        Public Property AmazonBucket() As String
            Get
                Return _AmazonBucket
            End Get
            Set(ByVal value As String)
                _AmazonBucket = value
            End Set
        End Property

        Public Property AmazonFileName() As String
            Get
                Return _AmazonFileName
            End Get
            Set(ByVal value As String)
                _AmazonFileName = value
            End Set
        End Property

        ''' <summary>
        ''' Paired with AmazonBucket and AmazonFileName above, which are set separately; nothing
        ''' here requires them to be filled when this flag is True.
        ''' </summary>
        Public Property HostedAmazon() As Boolean
            Get
                Return _HostedAmazon
            End Get
            Set(ByVal value As Boolean)
                _HostedAmazon = value
            End Set
        End Property

        Public Property HostedOtherServer() As Boolean
            Get
                Return _HostedOtherServer
            End Get
            Set(ByVal value As Boolean)
                _HostedOtherServer = value
            End Set
        End Property

        Public Property QualityType() As Integer
            Get
                Return _QualityType
            End Get
            Set(ByVal value As Integer)
                _QualityType = value
            End Set
        End Property

#End Region

    End Class
End Namespace
