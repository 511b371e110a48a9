' Presentation settings limiting this style to one album. All other capabilities use the base
' defaults.
Namespace Presentation

Public Class ThreeDCarousel
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Single
        End Get
    End Property

End Class

End Namespace
