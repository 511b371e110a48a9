' Presentation settings for a single-album style that leaves room beside the photo for a column of
' configurable width. The photo width is the gallery width minus the itemWidth attribute read from
' an XML file in the gallery's server folder.
Imports System
Imports System.Xml
Imports DotNetNuke.Entities
Imports DotNetNuke.Framework

#Region " Api "

Namespace Presentation

Public Class RightHeader
    Inherits PresentationProvider

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        Dim thumbWidth As Integer
        Try
            ' Reads RightHeaderCfg.xml under the portal home path plus ServerPath, or
            ' RightHeaderCfg.<UserKeyId>.xml in a personal gallery.
            Dim cfgRelPath As String = invokingControl.PortalSettings.HomeDirectoryMapPath + invokingControl.ServerPath & "\RightHeaderCfg"
            If invokingControl.GalleryMode = RunMode.PersonalGallery Then
                cfgRelPath &= "." & invokingControl.UserKeyId.ToString
            End If
            cfgRelPath &= ".xml"
            Dim configuration As XmlAttributeCollection = GetConfigurationElement(cfgRelPath)
            thumbWidth = Utility.SafeParse(configuration("itemWidth").Value)
        Catch ex As Exception
            ' Any failure falls back to 150. That covers a missing file, a missing /gallery
            ' element (GetConfigurationElement then returns Nothing) and a missing itemWidth
            ' attribute.
            thumbWidth = 150
        End Try

        ' A 900x500 gallery with itemWidth 200 gives 700x500.
        Dim result As New System.Drawing.Size(gallerySize.Width - thumbWidth, gallerySize.Height)
        Return result
    End Function

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Single
        End Get
    End Property

    ''' <summary>
    ''' Returns the attributes of the root /gallery element, or Nothing if reading the file or the
    ''' lookup fails.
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

End Class

End Namespace

#End Region
