' Serves a stylesheet from inside the web application with every [MODULEID] token replaced by the
' smid value, so one CSS file can be scoped to each module instance. The CP path is mapped to disk
' and checked before it is read. Anything outside the application root, or without a .css
' extension, gets a 404.
Imports System.Web
Imports System.Web.Services

Public Class GetCSS
    Implements System.Web.IHttpHandler

    Private ModuleID As Integer
    Private mycsspath As String
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        mycsspath = context.Request("CP")
        ModuleID = context.Request("smid")
        ' MapPath turns the virtual CP value into a physical path, which IsStyleSheetPath then
        ' normalizes and checks.
        mycsspath = Web.HttpContext.Current.Server.MapPath(mycsspath)
        If Not IsStyleSheetPath(mycsspath) Then
            context.Response.StatusCode = 404
            Return
        End If
        Dim mycsscontent As String = pubModule.ReadFromTextFile(mycsspath)
        Dim mycss As String = mycsscontent
        mycss = mycss.Replace("[MODULEID]", ModuleID.ToString)
        context.Response.ContentType = "text/css"
        context.Response.Write(mycss)
    End Sub

    Private Shared Function IsStyleSheetPath(ByVal physicalPath As String) As Boolean
        ' GetFullPath resolves any .. segments, so the prefix test compares the real location
        ' rather than the raw text.
        Dim fullPath As String = System.IO.Path.GetFullPath(physicalPath)
        Dim appRoot As String = System.IO.Path.GetFullPath(HttpRuntime.AppDomainAppPath)
        ' The trailing separator stops a sibling folder whose name merely starts with the root
        ' folder's name from passing the prefix test.
        If Not appRoot.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            appRoot &= System.IO.Path.DirectorySeparatorChar
        End If
        Return fullPath.StartsWith(appRoot, StringComparison.OrdinalIgnoreCase) AndAlso _
            String.Equals(System.IO.Path.GetExtension(fullPath), ".css", StringComparison.OrdinalIgnoreCase)
    End Function

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
