' Presentation settings for a single-album style that supports background music. Photos get the
' gallery width less 64 and the gallery height less the controlBarHeight read from SideNavCfg.xml,
' or from SideNavCfg.<UserKeyId>.xml in a personal gallery.
Imports System
Imports System.Xml
Imports DotNetNuke

#Region " Api "

Namespace Presentation

Public Class SideNav
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Single
        End Get
    End Property

    Public Overrides ReadOnly Property SupportBackgroundMusic() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        Dim barHeight As Integer
        Try
            Dim cfgRelPath As String = invokingControl.PortalSettings.HomeDirectoryMapPath + invokingControl.ServerPath & "\SideNavCfg"
            If invokingControl.GalleryMode = RunMode.PersonalGallery Then
                cfgRelPath &= "." & invokingControl.UserKeyId.ToString
            End If
            cfgRelPath &= ".xml"
            Dim configuration As XmlAttributeCollection = GetConfigurationElement(cfgRelPath)
            barHeight = Utility.SafeParse(configuration("controlBarHeight").Value)
        Catch ex As Exception
            ' Used when the file, its /gallery element or the controlBarHeight attribute is
            ' missing, since each of these makes the attribute lookup throw.
            barHeight = 50
        End Try
        ' An 800x600 gallery with a 40-pixel bar gives 736x560. With no readable config it gives
        ' 736x550.
        Dim result As New System.Drawing.Size(gallerySize.Width - 64, gallerySize.Height - barHeight)
        Return result
    End Function

    Public Function GetConfigurationElement(ByVal configuration As String) As XmlAttributeCollection
        ' Yields Nothing on any failure, which the caller's Try turns into the default bar height.
        Try
            Dim xDoc As XmlDocument = Utility.ReadXML(configuration)
            Dim xElement As XmlElement = CType(xDoc.SelectSingleNode("/gallery"), XmlElement)
            Return xElement.Attributes
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class

End Namespace

#End Region
