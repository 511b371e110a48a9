' Presentation settings that switch off RSS subscription and use MultipleAlbumsSupport.Plain.
' Photo size, media and the other capabilities stay at PresentationProvider's defaults.
Namespace Presentation
		
Public Class MacStyle
    Inherits PresentationProvider

    Public Overrides ReadOnly Property SupportRssSubscription() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportMultipleAlbums() As MultipleAlbumsSupport
        Get
            Return MultipleAlbumsSupport.Plain
        End Get
    End Property

End Class

End Namespace
