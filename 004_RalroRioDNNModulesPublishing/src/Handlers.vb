Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.IO
Imports RalroRio.DNN.Modules.Publishing.DAL

''' <summary>Resizes a site image (image, width, height) to fit the box; the crop handler fills the box and cuts the rest.</summary>
Public Class ImageResizeHandler
    Implements IHttpHandler

    ''' <summary>
    ''' False makes ProcessRequest fit the whole image inside the requested box; the subclass
    ''' returns True to fill the box and trim the overflow instead.
    ''' </summary>
    Protected Overridable ReadOnly Property Crop As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            ' The handler keeps no per-request state in fields, so ASP.NET may reuse one instance
            ' for many requests.
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim image As String = context.Request.QueryString("image")
        Dim width, height As Integer
        ' A missing or non-numeric width or height leaves 0 here, and a source dimension replaces
        ' it below.
        Integer.TryParse(context.Request.QueryString("width"), width)
        Integer.TryParse(context.Request.QueryString("height"), height)
        ' The If operator only evaluates the branch it picks, so StartsWith is never called on a
        ' missing image. A bare relative path gets "~/" in front, so "images/a.png" maps as
        ' "~/images/a.png".
        Dim file As String = If(String.IsNullOrEmpty(image), Nothing, context.Server.MapPath(If(image.StartsWith("~") OrElse image.StartsWith("/"), image, "~/" & image)))
        If file Is Nothing OrElse Not System.IO.File.Exists(file) Then
            context.Response.StatusCode = 404
            Return
        End If
        Using source As Image = System.Drawing.Image.FromFile(file)
            If width <= 0 Then width = source.Width
            If height <= 0 Then height = source.Height
            ' For example, a 400x200 source in a 100x100 box scales by Min(0.25, 0.5) = 0.25 to
            ' 100x50 when fitting. When cropping it scales by Max = 0.5 to 200x100, which covers
            ' the box.
            Dim scale As Double = If(Crop, Math.Max(width / source.Width, height / source.Height), Math.Min(width / source.Width, height / source.Height))
            ' Max(1, ...) keeps both sides positive for the Bitmap constructor even when a tiny
            ' box scales a dimension to 0.
            Dim w As Integer = Math.Max(1, CInt(source.Width * scale)), h As Integer = Math.Max(1, CInt(source.Height * scale))
            ' When cropping, the canvas is exactly the box; when fitting, it is the scaled size,
            ' so one side can come out smaller than requested.
            Using target As New Bitmap(If(Crop, width, w), If(Crop, height, h))
                Using g As Graphics = Graphics.FromImage(target)
                    ' Cropping centres the scaled image, so negative offsets cut both edges
                    ' equally. In the 400x200 example, (100 - 200) \ 2 = -50 shows the middle 100
                    ' columns.
                    g.DrawImage(source, If(Crop, (width - w) \ 2, 0), If(Crop, (height - h) \ 2, 0), w, h)
                End Using
                ' The PNG is encoded into memory first and then sent as one byte array, so the
                ' encoder writes to a seekable stream.
                Dim ms As New MemoryStream()
                target.Save(ms, Imaging.ImageFormat.Png)
                context.Response.ContentType = "image/png"
                context.Response.BinaryWrite(ms.ToArray())
            End Using
        End Using
    End Sub
End Class

''' <summary>
''' Only the Crop flag differs, so resizing, the 404 on a missing file and the PNG output are shared
''' with the base handler.
''' </summary>
Public Class ImageResizeAndCropHandler
    Inherits ImageResizeHandler

    Protected Overrides ReadOnly Property Crop As Boolean
        Get
            Return True
        End Get
    End Property
End Class

''' <summary>The e-mail popup's request (to, from, msg, ArticleID, TabID): mails the article's link and counts it.</summary>
Public Class EmailHandlerPage
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim articleId As Integer, tabId As Integer
        ' An unparsable ArticleID or TabID stays 0 and still flows into the link and the counter.
        Integer.TryParse(Request.QueryString("ArticleID"), articleId)
        Integer.TryParse(Request.QueryString("TabID"), tabId)
        Dim from As String = Request.QueryString("from"), [to] As String = Request.QueryString("to")
        Dim ps As DotNetNuke.Entities.Portals.PortalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings()
        ' GetLeftPart(Authority) gives scheme, host and port, which turns NavigateURL's path into
        ' an absolute link the recipient can open.
        Dim link As String = Request.Url.GetLeftPart(UriPartial.Authority) & DotNetNuke.Common.Globals.NavigateURL(tabId, "", "ArticleID=" & articleId)
        Dim folder As String = Server.MapPath(Common.PathToArticleDetail & "Controls/")
        ' The subject and body come from text templates in the article detail Controls folder, and
        ' their (placeholders) are replaced with the request's values.
        Dim subject As String = File.ReadAllText(Path.Combine(folder, "email_subject.txt")).Replace("(fromEmail)", from)
        Dim body As String = File.ReadAllText(Path.Combine(folder, "email_body.txt")).Replace("(fromEmail)", from).Replace("(articleLink)", link).Replace("(portal)", ps.PortalName).Replace("(userMessage)", Request.QueryString("msg"))
        Dim result As String = DotNetNuke.Services.Mail.Mail.SendMail(from, [to], "", subject, body, "", DotNetNuke.Services.Mail.MailFormat.Text.ToString, "", "", "", "")
        ' The counter rises only when SendMail returns an empty string, which this code treats as
        ' success.
        If result = "" Then Call (New ControllerArticle).IncrementNumberOfEmails(articleId, ps.PortalId)
        Response.ContentType = "text/plain"
        ' The caller receives "OK" or the text SendMail returned.
        Response.Write(If(result = "", "OK", result))
        ' Ending the response keeps the page from appending its own markup after the plain-text
        ' answer.
        Response.End()
    End Sub
End Class

''' <summary>The recommend link's request (ArticleID): counts one more recommendation.</summary>
Public Class RecommendArticleHandlerPage
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim articleId As Integer
        ' Only a parsable ArticleID is counted, yet the reply is "OK" either way.
        If Integer.TryParse(Request.QueryString("ArticleID"), articleId) Then Call (New ControllerArticle).IncrementNumberOfRecommendations(articleId, DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings().PortalId)
        Response.ContentType = "text/plain"
        Response.Write("OK")
        Response.End()
    End Sub
End Class

''' <summary>The print page of an article (ArticleID, siteID): its title, subtitle, summary and text.</summary>
Public Class ArticleDetailPrintPage
    Inherits Page

    Protected litArticle As Literal

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim articleId As Integer, portalId As Integer
        Integer.TryParse(Request.QueryString("ArticleID"), articleId)
        ' The portal comes from siteID rather than the current portal settings, and an unparsable
        ' value gives 0.
        Integer.TryParse(Request.QueryString("siteID"), portalId)
        Dim article As InfoArticle = (New ControllerArticle).GetArticle(articleId, False, portalId)
        If article Is Nothing Then
            Response.StatusCode = 404
            ' The request stops here with a 404 status and a readable message instead of the
            ' article.
            litArticle.Text = "<p>Article not found.</p>"
            Return
        End If
        Title = article.Title
        ' Title and subtitle are HTML-encoded, while Description and ArticleText are added without
        ' encoding so their stored HTML renders.
        litArticle.Text = "<h1>" & HttpUtility.HtmlEncode(article.Title) & "</h1><h2>" & HttpUtility.HtmlEncode(article.SubTitle) & "</h2><p>" & article.Description & "</p><div>" & article.ArticleText & "</div>"
    End Sub
End Class

''' <summary>The image picker's gallery: the images of the folder (RootFolder/CurrentFolder); a click hands the image's address to the picker (OutsideID) and closes the window.</summary>
Public Class FckImageGalleryPage
    Inherits Page

    Protected litImages As Literal

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Both query values are joined with slashes and backslashes become slashes. RootFolder
        ' "Portals/0/" with an empty CurrentFolder gives "/Portals/0//".
        Dim folder As String = ("/" & Request.QueryString("RootFolder") & "/" & Request.QueryString("CurrentFolder")).Replace("\", "/")
        ' One Replace pass turns "///" into "//", so the loop repeats until no double slash
        ' remains.
        While folder.Contains("//")
            folder = folder.Replace("//", "/")
        End While
        ' A path containing ".." falls back to the site root.
        If folder.Contains("..") Then folder = "/"
        Dim physical As String = Server.MapPath("~" & folder)
        Dim html As New System.Text.StringBuilder()
        If Directory.Exists(physical) Then
            For Each f As String In Directory.GetFiles(physical)
                ' Only gif, jpg, jpeg, png and bmp files are listed, matched without regard to
                ' case.
                If Not Regex.IsMatch(f, "\.(gif|jpe?g|png|bmp)$", RegexOptions.IgnoreCase) Then Continue For
                ' The trailing slash is trimmed before the file name is added, so "/Portals/0/"
                ' and "picker.png" give "/Portals/0/picker.png" after ApplicationPath.
                Dim url As String = DotNetNuke.Common.Globals.ApplicationPath & folder.TrimEnd("/"c) & "/" & Path.GetFileName(f)
                ' The click passes OutsideID and the image address to setURL in the opening
                ' window, then closes the gallery. Both values are JavaScript-encoded for the
                ' handler, and the address and name are attribute-encoded for the img tag.
                html.Append("<a class=""galleryImage"" href=""#"" onclick=""window.opener.setURL('" & HttpUtility.JavaScriptStringEncode(Request.QueryString("OutsideID")) & "', '" & HttpUtility.JavaScriptStringEncode(url) & "'); window.close(); return false;""><img src=""" & HttpUtility.HtmlAttributeEncode(url) & """ width=""100"" alt=""" & HttpUtility.HtmlAttributeEncode(Path.GetFileName(f)) & """ /></a> ")
            Next
        End If
        ' A folder that does not exist leaves the gallery empty instead of failing.
        litImages.Text = html.ToString()
    End Sub
End Class
