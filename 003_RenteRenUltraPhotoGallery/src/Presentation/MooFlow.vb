' Presentation settings for a single-album style whose photos may fill the whole gallery.
' SupportedMedia and the other flags come from PresentationProvider.
#Region " Api "

Namespace Presentation

Public Class MooFlow
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Single
        End Get
    End Property

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        Return gallerySize
    End Function

End Class

End Namespace

#End Region
