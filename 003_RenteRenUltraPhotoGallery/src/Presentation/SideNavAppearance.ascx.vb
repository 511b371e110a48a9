' Settings control for the side-navigation gallery. After the base class loads the stored settings
' from XML, it localizes the item text of the transition, on-click and thumbnail-position
' drop-downs.
Namespace Presentation
Public Class SideNavAppearance
    Inherits FlashGallerySettingBase

    Protected transition As System.Web.UI.WebControls.DropDownList
    Protected onClick As System.Web.UI.WebControls.DropDownList
    Protected thumbnailPosition As System.Web.UI.WebControls.DropDownList
   
    Protected Overrides Sub LoadCurrentSettingsFromXml()
        MyBase.LoadCurrentSettingsFromXml()
        LocalizeDropDownList(transition)
        LocalizeDropDownList(onClick)
        LocalizeDropDownList(thumbnailPosition)
    End Sub

End Class
End Namespace
