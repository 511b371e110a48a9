' Presentation settings for a style using MultipleAlbumsSupport.Plain, whose photo limit is the
' gallery size as passed in. Other capabilities keep PresentationProvider's defaults.
#Region " Api "

Namespace Presentation
    
Public Class SmoothGallery
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Plain
        End Get
    End Property

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        Return gallerySize
    End Function

End Class

End Namespace

#End Region
