' Presentation provider with plain multiple-album support and full-screen mode that overrides the
' supported-media value and keeps a strip of the gallery height free.
Namespace Presentation

	Public Class WidescreenTour1
		Inherits PresentationProvider

		Public Overrides ReadOnly Property SupportMultipleAlbums() As RenteRen.UltraPhotoGallery.MultipleAlbumsSupport
			Get
				Return MultipleAlbumsSupport.Plain
			End Get
		End Property

		Public Overrides ReadOnly Property SupportFullScreen() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property SupportedMedia() As Integer
			Get
				Return 3
			End Get
		End Property

		Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As RenteRen.UltraPhotoGallery.UPGControlBase) As System.Drawing.Size
			' Only height shrinks, by 70 pixels: an 800x600 gallery allows photos of 800x530.
			Return New System.Drawing.Size(gallerySize.Width, gallerySize.Height - 70)
		End Function

	End Class

End Namespace
