' Deletes an article image and renumbers the images that remain, keeping the article's default
' image file in step with the first of them. If no images remain, the article's image file is
' cleared.
Imports System.Web.UI
Imports System
Imports System.Web
Imports System.Collections.Generic
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RalroRio.DNN.Modules.Publishing.DAL

Namespace BLL

Public Class BusinessImage

    Public Sub RemoveImage(ByVal imageController As ControllerImages, ByVal imageID As Integer, ByVal ArticleID As Integer, ByVal PortalId As Integer)
        Dim articleController As New ControllerArticle

        '* Remove Image from DB
        imageController.DeleteImage(imageID)
        ' The list is read after the delete, so it holds only the remaining images, and the order
        ' it comes back in sets the new OrderIndex values.
        Dim articleImages As List(Of InfoImages) = imageController.GetImagesForArticle(ArticleID)

        Dim helpImage As InfoImages

        '* Re-index files in List
        For i As Integer = 0 To articleImages.Count - 1
            helpImage = articleImages(i)
            ' Example: with three remaining images, they get OrderIndex 1, 2 and 3. Only the first
            ' becomes the default, and its FullFilename is written to the article.
            helpImage.OrderIndex = i + 1
            helpImage.IsDefaultImage = False
            If i = 0 Then
                helpImage.IsDefaultImage = True
            End If
            If helpImage.IsDefaultImage Then
                articleController.UpdateArticleImageFile(PortalId, ArticleID, helpImage.FullFilename)
            End If
            imageController.UpdateImage(helpImage)
        Next

        '* Revert back to PP Default if No Images exist
        If articleImages.Count = 0 Then
            articleController.UpdateArticleImageFile(PortalId, ArticleID, "")
        End If

    End Sub

End Class

End Namespace
