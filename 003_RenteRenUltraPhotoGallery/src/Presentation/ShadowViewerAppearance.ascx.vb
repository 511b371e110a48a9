Namespace Presentation

	''' <summary>
	''' Page code for the appearance settings of the shadow viewer, built on the shared gallery
	''' settings base.
	''' </summary>
	Public Class ShadowViewerAppearance
		Inherits FlashGallerySettingBase

		Protected WithEvents showCaption As System.Web.UI.WebControls.DropDownList
		Protected WithEvents onClick As System.Web.UI.WebControls.DropDownList

		Protected Overrides Sub LoadCurrentSettingsFromXml()
			MyBase.LoadCurrentSettingsFromXml()
			' Localizing runs after the base load, so it acts on the dropdowns as the base load
			' left them.
			LocalizeDropDownList(showCaption)
			LocalizeDropDownList(onClick)
		End Sub

	End Class

End Namespace
