' Presentation settings for a single-album style that reports 15 for SupportedMedia. It fits
' photos into the gallery minus fixed margins.
#Region " Api "

Namespace Presentation

Public Class HtmlImageStack
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Single
        End Get
    End Property

    Public Overrides ReadOnly Property SupportedMedia() As Integer
        Get
            Return 15
        End Get
    End Property

    Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As UPGControlBase) As System.Drawing.Size
        ' Takes 260 off the width and 122 + 68 off the height, so an 800x600 gallery gives
        ' 540x410.
        Dim result As New System.Drawing.Size(gallerySize.Width - 260, gallerySize.Height - 122 - 68)
        Return result
    End Function

End Class

End Namespace

#End Region
