' Describes one presentation style to the gallery. It handles a single album, reports 1 for
' SupportedMedia and passes the gallery size through unchanged as the largest photo size.
#Region " Api "

Namespace Presentation
    
Public Class CloudCarousel
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Single
        End Get
    End Property

    Public Overrides ReadOnly Property SupportedMedia() As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        Return gallerySize
    End Function

End Class

End Namespace

#End Region
