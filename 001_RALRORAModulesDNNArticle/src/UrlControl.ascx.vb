Imports System.IO
Imports DotNetNuke.Services.FileSystem

''' <summary>
''' The article's image: an address, or a path under the portal's home folder. A file uploaded here
''' is saved in DefaultPath (a folder under the portal's home folder) and its path becomes the Url.
''' </summary>
Partial Public Class UrlControl
    Inherits DotNetNuke.Framework.UserControlBase

    ''' <summary>The folder, relative to the portal's home folder, that uploads go to ("" its root).</summary>
    Public Property DefaultPath() As String
        Get
            Return CStr(If(ViewState("DefaultPath"), ""))
        End Get
        Set(ByVal value As String)
            ViewState("DefaultPath") = value
        End Set
    End Property

    Public Property Url() As String
        Get
            Return txtUrl.Text.Trim
        End Get
        Set(ByVal value As String)
            txtUrl.Text = value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Page.IsPostBack AndAlso fileUpload.PostedFile IsNot Nothing AndAlso fileUpload.PostedFile.FileName <> "" Then
            Dim folder As String = DefaultPath.Replace("\", "/").TrimStart("/"c)
            If folder <> "" AndAlso Not folder.EndsWith("/") Then folder &= "/"
            Dim fileName As String = Path.GetFileName(fileUpload.PostedFile.FileName)
            Dim dir As String = Path.Combine(PortalSettings.HomeDirectoryMapPath, folder)
            Directory.CreateDirectory(dir)
            fileUpload.PostedFile.SaveAs(Path.Combine(dir, fileName))
            Dim objFolder As FolderInfo = New FolderController().GetFolder(PortalSettings.PortalId, folder, False)
            If objFolder IsNot Nothing Then
                Call New FileController().AddFile(PortalSettings.PortalId, fileName, Path.GetExtension(fileName).TrimStart("."c), fileUpload.PostedFile.ContentLength, 0, 0, fileUpload.PostedFile.ContentType, folder, objFolder.FolderID, True)
            End If
            txtUrl.Text = folder & fileName
        End If
    End Sub
End Class
