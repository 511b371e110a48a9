' Presentation provider that accepts only a single album and caps photo size below the gallery
' size.
Namespace Presentation

	Public Class TiltViewer
		Inherits PresentationProvider

		Public Overrides ReadOnly Property SupportMultipleAlbums() As RenteRen.UltraPhotoGallery.MultipleAlbumsSupport
			Get
				Return MultipleAlbumsSupport.Single
			End Get
		End Property

		Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As RenteRen.UltraPhotoGallery.UPGControlBase) As System.Drawing.Size
			' Width loses 100 and height 50 pixels, so an 800x600 gallery allows photos up to
			' 700x550.
			Return New System.Drawing.Size() With {.Width = gallerySize.Width - 100, .Height = gallerySize.Height - 50}
		End Function

	End Class

End Namespace
