' Presentation provider that enables background music and reserves vertical space below photos.
Namespace Presentation

	Public Class UMGClassic
		Inherits PresentationProvider

		Public Overrides Function GetMaxPhotoSize(ByVal gallerySize As System.Drawing.Size, ByVal invokingControl As RenteRen.UltraPhotoGallery.UPGControlBase) As System.Drawing.Size
			' Only height shrinks: an 800x600 gallery allows 800x480 photos.
			Return New System.Drawing.Size(gallerySize.Width, gallerySize.Height - 120)
		End Function

		Public Overrides ReadOnly Property SupportBackgroundMusic() As Boolean
			Get
				Return True
			End Get
		End Property

	End Class

End Namespace
