' Presentation settings that turn off RSS subscription and limit the style to one album.
' Everything else comes from PresentationProvider's defaults.
#Region " Api "

Namespace Presentation
		
Public Class Headline
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportRssSubscription() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Single
        End Get
    End Property

End Class

End Namespace

#End Region
