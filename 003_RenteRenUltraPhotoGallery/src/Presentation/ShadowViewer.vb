' Presentation settings for a nested-album style with full-screen support and a SupportedMedia of
' 11. The photo height is the gallery height less a fixed 12, less the configured thumbnailHeight,
' and less 15 more when showProgressSlider is on. Settings come from ShadowViewerCfg.xml, or from
' ShadowViewerCfg.<UserKeyId>.xml in a personal gallery.
Imports System
Imports System.Xml
Imports DotNetNuke

#Region " Api "

Namespace Presentation

Public Class ShadowViewer
    Inherits PresentationProvider

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        ' These defaults apply when the config cannot be read. Both values are read in one Try, so
        ' a failure on showProgressSlider still keeps a thumbnailHeight that was already read.
        Dim thumbnailHeight As Integer = 24
        Dim showProgressSlider As Boolean = True
        Try
            Dim cfgRelPath As String = invokingControl.PortalSettings.HomeDirectoryMapPath + invokingControl.ServerPath & "\ShadowViewerCfg"
            If invokingControl.GalleryMode = RunMode.PersonalGallery Then
                cfgRelPath &= "." & invokingControl.UserKeyId.ToString
            End If
            cfgRelPath &= ".xml"
            Dim configuration As XmlAttributeCollection = GetConfigurationElement(cfgRelPath)
            thumbnailHeight = Utility.SafeParse(configuration("thumbnailHeight").Value)
            showProgressSlider = Utility.SafeToBoolean(configuration("showProgressSlider").Value)
        Catch ex As Exception
            'do nothing
        End Try

        ' A 600-high gallery with thumbnailHeight 60 and the slider on gives 600 - 12 - 60 - 15 =
        ' 513. The width is unchanged.
        Dim height As Integer = gallerySize.Height - 12 - thumbnailHeight
        If showProgressSlider Then
            height -= 15
        End If
        Dim result As New System.Drawing.Size(gallerySize.Width, height)
        Return result
    End Function

    ''' <summary>
    ''' Returns the /gallery attributes, or Nothing on any read or lookup failure. The caller's Try
    ''' then keeps its defaults.
    ''' </summary>
    Public Function GetConfigurationElement(ByVal configuration As String) As XmlAttributeCollection
        Try
            Dim xDoc As XmlDocument = Utility.ReadXML(configuration)
            Dim xElement As XmlElement = CType(xDoc.SelectSingleNode("/gallery"), XmlElement)
            Return xElement.Attributes
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Nested
        End Get
    End Property

    Public Overrides ReadOnly Property SupportFullScreen() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property SupportedMedia() As Integer
        Get
            Return 11
        End Get
    End Property

End Class

End Namespace

#End Region
