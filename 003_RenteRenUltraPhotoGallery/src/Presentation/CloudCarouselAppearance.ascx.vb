Imports DotNetNuke.Common.Utilities
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Presentation

Public Class CloudCarouselAppearance
    Inherits UPGControlBase

    Protected WithEvents chkbackground As CheckBox
    Protected WithEvents chkmouseWheel As CheckBox
    Protected WithEvents chkbringToFront As CheckBox
    Protected WithEvents clickEvent As DropDownList
    Protected WithEvents minScale As DropDownList
    Protected WithEvents reflHeight As DropDownList
    Protected WithEvents reflGap As DropDownList
    Protected WithEvents reflOpacity As DropDownList
    Protected WithEvents xPos As TextBox
    Protected WithEvents yPos As TextBox
    Protected WithEvents xRadius As TextBox
    Protected WithEvents yRadius As TextBox
    Protected WithEvents speed As DropDownList
    Protected WithEvents autoRotate As DropDownList
    Protected WithEvents autoRotateDelay As DropDownList
    Protected WithEvents cmdUpdate As LinkButton
    Protected WithEvents cmdCancel As LinkButton

    Default Public Overloads Property ModuleUserSetting(ByVal key As String) As String
        Get
            If GalleryMode = RunMode.PersonalGallery Then
                Return UPGSetting(key & UserId.ToString)
            Else
                Return UPGSetting(key)
            End If
        End Get
        Set(ByVal Value As String)
            If GalleryMode = RunMode.PersonalGallery Then
                UPGSetting(key & UserId.ToString) = Value
            Else
                UPGSetting(key) = Value
            End If
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            chkbackground.Checked = Me("CC_background") = "True"
            chkmouseWheel.Checked = Me("CC_mouseWheel") = "True"
            chkbringToFront.Checked = Me("CC_bringToFront") = "True"
            MakeSelection(clickEvent, Me("CC_clickEvent"))
            MakeSelection(minScale, Me("CC_minScale"))
            MakeSelection(reflHeight, Me("CC_reflHeight"))
            MakeSelection(reflGap, Me("CC_reflGap"))
            MakeSelection(reflOpacity, Me("CC_reflOpacity"))
            xPos.Text = Me("CC_xPos")
            yPos.Text = Me("CC_yPos")
            xRadius.Text = Me("CC_xRadius")
            yRadius.Text = Me("CC_yRadius")
            MakeSelection(speed, Me("CC_speed"))
            MakeSelection(autoRotate, Me("CC_autoRotate"))
            MakeSelection(autoRotateDelay, Me("CC_autoRotateDelay"))
        End If
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Me("CC_background") = chkbackground.Checked.ToString
        Me("CC_mouseWheel") = chkmouseWheel.Checked.ToString
        Me("CC_bringToFront") = chkbringToFront.Checked.ToString
        Me("CC_clickEvent") = clickEvent.SelectedValue
        Me("CC_minScale") = minScale.SelectedValue
        Me("CC_reflHeight") = reflHeight.SelectedValue
        Me("CC_reflGap") = reflGap.SelectedValue
        Me("CC_reflOpacity") = reflOpacity.SelectedValue
        If Utility.SafeParse(xPos.Text) > 0 Then
            Me("CC_xPos") = xPos.Text
        Else
            Me("CC_xPos") = ""
        End If
        If Utility.SafeParse(yPos.Text) > 0 Then
            Me("CC_yPos") = yPos.Text
        Else
            Me("CC_yPos") = ""
        End If
        If Utility.SafeParse(xRadius.Text) > 0 Then
            Me("CC_xRadius") = xRadius.Text
        Else
            Me("CC_xRadius") = ""
        End If
        If Utility.SafeParse(yRadius.Text) > 0 Then
            Me("CC_yRadius") = yRadius.Text
        Else
            Me("CC_yRadius") = ""
        End If
        Me("CC_speed") = speed.SelectedValue
        Me("CC_autoRotate") = autoRotate.SelectedValue
        Me("CC_autoRotateDelay") = autoRotateDelay.SelectedValue
        SimpleReturn()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.SimpleReturn()
    End Sub
End Class

End Namespace
