''' <summary>
''' The gallery's view: the admin menu for users with rights, then the display control of the
''' presentation chosen for the module (or for the owner of a personal gallery), loaded by its
''' DisplayCtl name as the settings screen's embed code and Popup.aspx load it.
''' </summary>
Public Class UltraPhotoGallery
    Inherits UPGControlBase

    Protected ctlHeader As Header
    Protected plhPresentation As System.Web.UI.WebControls.PlaceHolder
    Protected lblMessage As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
        ctlHeader.Visible = UserPermission >= UPGPermission.AddPhoto
        Dim presentation As PresentationInfo = PreferedPresentation(UserId)
        If presentation Is Nothing Then
            lblMessage.Text = Localize("NoPresentation")
            Return
        End If
        Dim display As UPGControlBase = CType(LoadControl(presentation.DisplayCtl & ".ascx"), UPGControlBase)
        display.ID = presentation.DisplayCtl
        display.ModuleConfiguration = Me.ModuleConfiguration
        plhPresentation.Controls.Add(display)
    End Sub

End Class
