' Presentation settings for a style that allows nested albums and reports 15 for SupportedMedia.
' Its photo limit is a new Size with the gallery's own width and height, which is the same result
' the base class gives.
#Region " Api "

Namespace Presentation

Public Class MediaLibrary
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Nested
        End Get
    End Property

    Public Overrides ReadOnly Property SupportedMedia() As Integer
        Get
            Return 15
        End Get
    End Property

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        Dim result As New System.Drawing.Size(gallerySize.Width, gallerySize.Height)
        Return result
    End Function

End Class

End Namespace

#End Region
