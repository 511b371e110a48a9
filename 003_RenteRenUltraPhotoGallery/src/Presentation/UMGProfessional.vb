' Presentation provider with plain multiple-album support, background music and full-screen mode,
' whose photos may fill the whole gallery.
Namespace Presentation

	Public Class UMGProfessional
		Inherits PresentationProvider

		Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As RenteRen.UltraPhotoGallery.UPGControlBase) As System.Drawing.Size
			' No margin is reserved, so the maximum photo size equals the gallery size as passed
			' in.
			Return gallerySize
		End Function

		Public Overrides ReadOnly Property SupportMultipleAlbums() As RenteRen.UltraPhotoGallery.MultipleAlbumsSupport
			Get
				Return MultipleAlbumsSupport.Plain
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

	End Class

End Namespace
