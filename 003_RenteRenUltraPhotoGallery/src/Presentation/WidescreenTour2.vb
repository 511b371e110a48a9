' Presentation provider with plain multiple-album support that sizes photos to a 16:9 frame
' spanning the gallery width.
Namespace Presentation

	Public Class WidescreenTour2
		Inherits PresentationProvider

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

		Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As RenteRen.UltraPhotoGallery.UPGControlBase) As System.Drawing.Size
			' Height comes from width alone: 800 * 9 / 16 = 450, and CInt rounds fractional
			' results to nearest even.
			Return New System.Drawing.Size(gallerySize.Width, CInt(gallerySize.Width * 9 / 16))
		End Function

	End Class

End Namespace
