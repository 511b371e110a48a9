' Settings control that manages one background image for a random-position gallery, held in the
' "background" attribute. Loading shows the stored file name, or hides the label and remove button
' when no background is set. Saving runs the base save first, then uploads a posted .jpg, .jpeg or
' .png file into the mapped module root. The attribute then points at the new file. The remove
' handler deletes the stored file and clears the attribute.
Imports System
Imports System.Web.UI

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Namespace Presentation

    Partial Public Class RandomPositionAppearance
        Inherits FlashGallerySettingBase

        Protected Overrides Sub LoadCurrentSettingsFromXml()
            MyBase.LoadCurrentSettingsFromXml()

            Dim background As String = GetAttribute("background")
            If background <> "" Then
                lblbackground.Visible = True
                lblbackground.Text = IO.Path.GetFileName(background)
            Else
                lblbackground.Visible = False
                cmdRemoveBackground.Visible = False
            End If
        End Sub

        Protected Overrides Sub SaveCurrentSettingsToXml()
            MyBase.SaveCurrentSettingsToXml()

            If background.PostedFile IsNot Nothing Then
                Dim backgroundName As String
                If background.PostedFile.ContentLength > 0 Then
                    backgroundName = IO.Path.GetFileName(background.PostedFile.FileName)
                    ' check image type
                    If IO.Path.GetExtension(backgroundName).ToLower = ".jpg" Or IO.Path.GetExtension(backgroundName).ToLower = ".jpeg" Or IO.Path.GetExtension(backgroundName).ToLower = ".png" Then
                        ' The previous file is deleted after a successful upload. The attribute changes
                        ' only when UploadFile returns an empty result.
                        Dim oldImagePath As String = GetAttribute("background")
                        Dim uploadResult As String = FileSystemUtils.UploadFile(UMGModuleRootMapped, background.PostedFile, False)
                        If uploadResult = "" Then
                            ' The names are compared ignoring case, so an old "bg.jpg" and a new
                            ' upload "BG.JPG" count as the same file. Deleting in that case would
                            ' remove the file that was just uploaded.
                            If (oldImagePath <> "") AndAlso Not String.Equals(IO.Path.GetFileName(oldImagePath), backgroundName, StringComparison.OrdinalIgnoreCase) Then
                                Utility.DeleteFile(UMGModuleRootMapped, IO.Path.GetFileName(oldImagePath))
                            End If
                            ' The stored value uses the module root path, but deletes run against
                            ' the mapped folder, so only the file-name part is reused there.
                            SetAttribute("background", UMGModuleRoot & backgroundName)
                        End If
                    End If
                End If
            End If

        End Sub

        Private Sub cmdRemoveBackground_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemoveBackground.Click
            Dim background As String = GetAttribute("background")
            If (background <> "") Then
                Utility.DeleteFile(UMGModuleRootMapped, IO.Path.GetFileName(background))
            End If
            ' The attribute is cleared even when it was already empty, so this handler always
            ' leaves the setting blank.
            SetAttribute("background", "")
            lblbackground.Visible = False
            cmdRemoveBackground.Visible = False
        End Sub

    End Class

End Namespace
