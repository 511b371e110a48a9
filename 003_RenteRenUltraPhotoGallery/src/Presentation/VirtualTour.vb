' Presentation provider for a single album with background music and full-screen mode but no RSS
' subscription; it reports a zero photo size instead of deriving one from the gallery.
Namespace Presentation

    Public Class VirtualTour
        Inherits PresentationProvider

        Public Overrides ReadOnly Property SupportRssSubscription() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SupportMultipleAlbums() As RenteRen.UltraPhotoGallery.MultipleAlbumsSupport
            Get
                Return MultipleAlbumsSupport.Single
            End Get
        End Property

        Public Overrides ReadOnly Property SupportBackgroundMusic() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property SupportFullScreen() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As RenteRen.UltraPhotoGallery.UPGControlBase) As System.Drawing.Size
            ' The result ignores both arguments and is the same 0x0 for any gallery size or
            ' invoking control.
            Return New System.Drawing.Size(0, 0)
        End Function
    End Class

End Namespace
