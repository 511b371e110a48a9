' Presentation settings for a style using MultipleAlbumsSupport.Plain. It restates the base values
' for SupportedMedia (1) and for the photo limit (the gallery size as given), so neither override
' changes behavior.
#Region " Api "

Namespace Presentation
    
Public Class PhotoStack
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Plain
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
