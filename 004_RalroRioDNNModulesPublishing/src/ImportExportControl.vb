Imports RalroRio.DNN.Modules.Publishing.DAL

''' <summary>
''' The list module's XML export and import (ImportExport's format) of the portal's categories, articles and
''' their category links: Export writes the portal's RalroRioPublish.xml and links it, Import reads that file
''' back, so what it holds comes in again under new ids.
''' </summary>
Public Class ImportExportControl
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    Private Const FileName As String = "RalroRioPublish.xml"

    Protected lblMessage As Label

    Protected Sub cmdExport_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim articles As List(Of InfoArticle) = (New ControllerArticle).GetArticles(False, PortalId, False, False, "NONE", "ASC", True, False)
        Dim ids As String = String.Join(",", articles.Select(Function(a) a.ArticleID.ToString()).ToArray())
        Dim data As New List(Of Object) From {
            (New ControllerCategory).GetCategories(PortalId, True, CInt(Common.CategoryTypes.Keyword), ""),
            articles,
            (New ControllerArticleCategory).GetArticleCategoriesByArticleIDs(ids, PortalId)}
        lblMessage.Text = ImportExport.WriteXMLFile(data, LocalResourceFile, PortalSettings.HomeDirectory & FileName, PortalSettings.HomeDirectoryMapPath & FileName)
    End Sub

    Protected Sub cmdImport_Click(ByVal sender As Object, ByVal e As EventArgs)
        lblMessage.Text = ImportExport.ReadXMLFile(PortalSettings.HomeDirectoryMapPath & FileName, LocalResourceFile, PortalId)
    End Sub
End Class
