Imports System.Drawing
Imports System.Text
Imports System.Web
Imports System.Web.Caching
Imports System.Xml



Public Class PhotoExif
    Inherits AspxPageBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Load EXIF data from original photo image as XML
    ''' </summary>
    Public Sub LoadExif(ByVal args() As String)
        Dim strSrcPath, strServerPath As String
        strSrcPath = Utility.SafeToString(Request.QueryString("Src"))
        If strSrcPath = "" Then Return

        ' Response XML
        Response.Clear()
        Response.ContentType = "text/xml"
        Dim writer As New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
        writer.WriteStartDocument()
        writer.WriteStartElement("exif")


        Dim hash As New Hashtable
        Dim exif As New ExifReader
        If strSrcPath.ToLower.StartsWith("http://") OrElse strSrcPath.ToLower.StartsWith("https://") Then
            Dim photoUri As Uri = Nothing
            Dim photo As PhotoInfo = PhotoController.Get(Utility.SafeParse(Request.QueryString("Id")))
            If photo IsNot Nothing AndAlso photo.Src = strSrcPath Then
                exif.Read(strSrcPath)
            ElseIf Uri.TryCreate(strSrcPath, UriKind.Absolute, photoUri) AndAlso String.Equals(photoUri.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase) Then
                exif.Read(Server.MapPath(photoUri.LocalPath))
            End If
        Else
            strServerPath = Server.MapPath(strSrcPath)
            exif.Read(strServerPath)
        End If
        For j As Integer = 0 To exif.ExifMetadata.Count - 1
            Dim meta As ExifReader.ExifMetadataInfo = CType(exif.ExifMetadata(j), ExifReader.ExifMetadataInfo)
            If Not hash.Contains(meta.Name) Then
                hash.Add(meta.Name, meta.Value)
            End If

        Next
        For i As Integer = 0 To args.Length - 1
            If hash.Contains(args(i)) Then
                writer.WriteStartElement("attribute")
                writer.WriteAttributeString("name", args(i))
                writer.WriteAttributeString("value", CType(hash(args(i)), String))
                writer.WriteEndElement()
            End If
        Next
        writer.WriteEndElement()
        writer.WriteEndDocument()
        writer.Flush()
        writer.Close()
        Response.End()
    End Sub

End Class
