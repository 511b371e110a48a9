' Settings panel for a 3D carousel's logo and background images, which are kept as the "logo" and
' "background" attributes of the settings XML that the base class loads and saves. On load it
' shows the current logo as an image and the background as a file name, and hides each remove link
' when no image is set. The remove handlers pass the stored file name to Utility.DeleteFile and
' clear the attribute. The save override accepts only .jpg, .jpeg or .png uploads, stores them in
' the module root folder and records their URL, removing the previous file only after the new
' upload reports no error.
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports DotNetNuke.Common.Utilities


Namespace Presentation
Public Class ThreeDCarouselAppearance
    Inherits FlashGallerySettingBase

    Protected WithEvents imgLogo As Global.System.Web.UI.WebControls.Image
    Protected WithEvents cmdRemoveLogo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents fileLogo As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents lblbackground As Global.System.Web.UI.WebControls.Label
    Protected WithEvents fileBackground As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents cmdRemoveBackground As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents onClick As Global.System.Web.UI.WebControls.DropDownList


    ''' <summary>
    ''' The base load runs first so that GetAttribute returns the current values. An empty attribute
    ''' means no image is set, so both the preview and its remove link are hidden.
    ''' </summary>
    Protected Overrides Sub LoadCurrentSettingsFromXml()
        MyBase.LoadCurrentSettingsFromXml()

        LocalizeDropDownList(onClick)

        Dim Logo As String = GetAttribute("logo")
        If Logo <> "" Then
            imgLogo.Visible = True
            imgLogo.ImageUrl = Logo
        Else
            imgLogo.Visible = False
            cmdRemoveLogo.Visible = False
        End If

        Dim background As String = GetAttribute("background")
        If background <> "" Then
            lblbackground.Visible = True
            ' Only the file name is shown: a stored value ending in "/sky.png" is displayed as
            ' "sky.png".
            lblbackground.Text = Path.GetFileName(background)
        Else
            lblbackground.Visible = False
            cmdRemoveBackground.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Only the file-name part of the stored URL is used, resolved against the mapped module root,
    ''' which is the folder uploads are written to. The attribute is cleared even if it was already
    ''' empty. The remove link itself stays visible until the next load.
    ''' </summary>
    Private Sub cmdRemoveLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveLogo.Click
        Dim Logo As String = GetAttribute("logo")
        If Logo <> "" Then
            Utility.DeleteFile(UMGModuleRootMapped, Path.GetFileName(Logo))
        End If
        SetAttribute("logo", "")
        imgLogo.Visible = False
    End Sub

    Private Sub cmdRemoveBackground_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveBackground.Click
        Dim background As String = GetAttribute("background")
        If background <> "" Then
            Utility.DeleteFile(UMGModuleRootMapped, Path.GetFileName(background))
        End If
        SetAttribute("background", "")
        lblbackground.Visible = False
    End Sub


    Protected Overrides Sub SaveCurrentSettingsToXml()
        MyBase.SaveCurrentSettingsToXml()

        If fileLogo.PostedFile IsNot Nothing Then
            ' A zero-length posted file is ignored, so leaving the field empty keeps the current
            ' logo.
            If fileLogo.PostedFile.ContentLength > 0 Then
                Dim strFileName As String = Path.GetFileName(fileLogo.PostedFile.FileName)
                ' The extension is lowercased before comparing, so "Logo.PNG" passes. Any other
                ' type, such as ".gif", is skipped without a message and the setting stays
                ' unchanged.
                If Path.GetExtension(strFileName).ToLower = ".jpg" Or Path.GetExtension(strFileName).ToLower = ".jpeg" Or Path.GetExtension(strFileName).ToLower = ".png" Then
                    ' The previous value is read before the upload so the old file can still be
                    ' found once the attribute is overwritten.
                    Dim LogoFileName As String = GetAttribute("logo")

                    Dim strError As String = FileSystemUtils.UploadFile(UMGModuleRootMapped, fileLogo.PostedFile, False)
                    ' A non-empty string from UploadFile counts as failure, in which case neither
                    ' the attribute nor the old file is touched. The old file is kept when its
                    ' name matches the new one ignoring case, because that name now belongs to the
                    ' upload.
                    If strError = "" Then
                        ' The old image is removed after the new upload succeeds.
                        If LogoFileName <> "" AndAlso Not String.Equals(Path.GetFileName(LogoFileName), strFileName, StringComparison.OrdinalIgnoreCase) Then
                            Utility.DeleteFile(UMGModuleRootMapped, Path.GetFileName(LogoFileName))
                        End If
                        ' The stored value is the module's URL root followed by the file name.
                        ' GetFileName later recovers just "logo.png" from it for display or
                        ' deletion.
                        SetAttribute("logo", UMGModuleRoot & strFileName)
                    End If
                End If
            End If
        End If

        If fileBackground.PostedFile IsNot Nothing Then
            If fileBackground.PostedFile.ContentLength > 0 Then
                Dim strFileName As String = Path.GetFileName(fileBackground.PostedFile.FileName)
                If Path.GetExtension(strFileName).ToLower = ".jpg" Or Path.GetExtension(strFileName).ToLower = ".jpeg" Or Path.GetExtension(strFileName).ToLower = ".png" Then
                    ' Same steps as the logo above, applied to the "background" attribute. Here
                    ' LogoFileName holds the previous background value.
                    Dim LogoFileName As String = GetAttribute("background")

                    Dim strError As String = FileSystemUtils.UploadFile(UMGModuleRootMapped, fileBackground.PostedFile, False)
                    If strError = "" Then
                        If LogoFileName <> "" AndAlso Not String.Equals(Path.GetFileName(LogoFileName), strFileName, StringComparison.OrdinalIgnoreCase) Then
                            Utility.DeleteFile(UMGModuleRootMapped, Path.GetFileName(LogoFileName))
                        End If
                        SetAttribute("background", UMGModuleRoot & strFileName)
                    End If

                End If
            End If
        End If
    End Sub

End Class
End Namespace
