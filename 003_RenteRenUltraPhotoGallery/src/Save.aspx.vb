Imports System.Web

''' <summary>
''' Sends a file of the gallery as a download, the "Save" link of SafeDownload.aspx: Src is the file's address
''' in the portal's folder (an outside address is only redirected to).
''' </summary>
Public Class Save
    Inherits AspxPageBase

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim src As String = Utility.SafeToString(Request.QueryString("Src"))
        If Utility.IsURL(src) Then
            Response.Redirect(src)
            Return
        End If
        Dim file As String = If(src = "", "", IO.Path.GetFullPath(Server.MapPath(src)))
        If Not file.StartsWith(IO.Path.GetFullPath(CurrentPortalSettings.HomeDirectoryMapPath)) OrElse Not IO.File.Exists(file) Then
            Response.StatusCode = 404
            Return
        End If
        Response.ContentType = "application/octet-stream"
        Response.AddHeader("Content-Disposition", "attachment; filename=" & HttpUtility.UrlEncode(IO.Path.GetFileName(file)))
        Response.TransmitFile(file)
        Response.End()
    End Sub

End Class
