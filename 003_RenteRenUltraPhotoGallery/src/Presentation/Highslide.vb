' Presentation settings for a style that allows nested albums, reports 15 for SupportedMedia and
' lets photos use the full gallery size. The other capabilities keep PresentationProvider's
' defaults.
#Region " Api "

Namespace Presentation

Public Class Highslide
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
        Return gallerySize
    End Function

End Class

End Namespace

#End Region
