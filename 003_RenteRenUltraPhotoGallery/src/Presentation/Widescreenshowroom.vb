Namespace Presentation

	''' <summary>
	''' Presentation provider that sizes photos to the gallery's full width minus a fixed 35-pixel
	''' strip of height, and reports plain multiple-album support and a supported-media value of 3.
	''' </summary>
	Public Class Widescreenshowroom
		Inherits PresentationProvider

		''' <summary>
		''' Keeps the full width and reserves 35 pixels of height; 800x600 gives 800x565.
		''' </summary>
		Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As RenteRen.UltraPhotoGallery.UPGControlBase) As System.Drawing.Size
			' The height is not clamped, so a gallery only 20 pixels high yields a height of -15.
			Return New System.Drawing.Size(gallerySize.Width, gallerySize.Height - 35)
		End Function

		Public Overrides ReadOnly Property SupportMultipleAlbums() As RenteRen.UltraPhotoGallery.MultipleAlbumsSupport
			Get
				Return MultipleAlbumsSupport.Plain
			End Get
		End Property

		Public Overrides ReadOnly Property SupportedMedia() As Integer
			Get
				Return 3
			End Get
		End Property

	End Class

End Namespace
