Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Web

Public Class ThumbnailImage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "


#End Region

    ''' <summary>
    ''' Serves a resized JPEG of an image under the portal folders, taking the file path, width,
    ''' height and quality (q) from the request and caching the encoded bytes by path, size and
    ''' quality.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here           

        Dim strPathName As String = Server.MapPath(HttpUtility.HtmlDecode(Request("FileName")))
        ' The mapped path must lie inside the Portals folder; appending the separator stops a
        ' sibling folder whose name merely begins with Portals from passing. Anything else gets a
        ' 404 before any file is opened.
        If Not strPathName.StartsWith(Server.MapPath("~/Portals") & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
            Response.StatusCode = 404
            Response.End()
            Exit Sub
        End If
        Dim intWidth As Int32 = 0
        Dim intHeight As Int32 = 0

        Dim strQuality As String
        Dim strCacheKey As String

        If (Not Request("width") Is Nothing) AndAlso IsNumeric(Request("width")) Then
            intWidth = CInt(Request("width"))
        End If
        If (Not Request("height") Is Nothing) AndAlso IsNumeric(Request("height")) Then
            intHeight = CInt(Request("height"))
        End If

        strQuality = ""
        If (Not Request("q") Is Nothing) Then
            strQuality = Request("q")
        End If

        Dim objMemoryStream As System.IO.MemoryStream
        Dim imageArray As Byte()
        Dim objGraphics As System.Drawing.Graphics = Nothing
        strCacheKey = ""
        ' The key starts at the last \Portals\ segment, so ...\Portals\0\a.jpg with width 200, no
        ' height and q=h gives \Portals\0\a.jpg200_0_h; if the segment is not found past index 0,
        ' the key stays empty and nothing is cached.
        If strPathName.IndexOf("\Portals\") > 0 Then
            strCacheKey = strPathName.Substring(strPathName.LastIndexOf("\Portals\")) & intWidth.ToString() & "_" & intHeight.ToString() & "_" & strQuality.ToString()
        End If

        ' A cache hit skips file access and drawing and serves the stored JPEG bytes directly.
        If (strCacheKey <> "" AndAlso Not (DataCache.GetCache(strCacheKey) Is Nothing)) Then
            imageArray = CType(DataCache.GetCache(strCacheKey), Byte())
            objMemoryStream = New System.IO.MemoryStream(imageArray)
        Else
            Dim objBitmap As Bitmap = Nothing
            Dim intOriginalWidth, intOriginalHeight, intOldImgWidth, intOldImgHeight, intNewImgWidth As Int32
            Dim imgExtension As String
            Dim objSourceImg As Image = System.Drawing.Bitmap.FromFile(strPathName)
            Try

            Dim intNewImgHeight As Integer

            intOriginalHeight = objSourceImg.Height
            intOriginalWidth = objSourceImg.Width
            intOldImgWidth = objSourceImg.Width
            intOldImgHeight = objSourceImg.Height
            intNewImgWidth = intWidth
            intNewImgHeight = intHeight

            ' With only a width, the height follows the source aspect ratio: 200 wide on an
            ' 800x600 source gives 200*600/800 = 150.
            If intNewImgWidth > 0 And intNewImgHeight = 0 Then
                intNewImgHeight = CType((intNewImgWidth * intOriginalHeight) / intOriginalWidth, Int32)
            End If

            ' With only a height, the width is derived from the ratio in the same way; when both
            ' are given, they are used as they are.
            If intNewImgHeight > 0 And intNewImgWidth = 0 Then
                intNewImgWidth = CType((intNewImgHeight * intOriginalWidth) / intOriginalHeight, Int32)
            End If

            ' No size, or a requested size larger than the source in either direction, falls back
            ' to the original dimensions, so images are never enlarged; width 1000 on an 800x600
            ' source renders at 800x600.
            If (intNewImgHeight = 0 And intNewImgWidth = 0) OrElse intNewImgWidth > intOriginalWidth OrElse intNewImgHeight > intOriginalHeight Then
                intNewImgHeight = intOriginalHeight
                intNewImgWidth = intOriginalWidth
            End If

            ' Only q=h, in any letter case, gets a 64-bit ARGB canvas; every other value gets
            ' 32-bit ARGB.
            Select Case strQuality.ToLower()
                Case "h"
                    objBitmap = New Bitmap(intNewImgWidth, intNewImgHeight, Imaging.PixelFormat.Format64bppArgb)
                Case Else
                    objBitmap = New Bitmap(intNewImgWidth, intNewImgHeight, Imaging.PixelFormat.Format32bppArgb)
            End Select

            objGraphics = Graphics.FromImage(objBitmap)

            imgExtension = strPathName.Substring(strPathName.LastIndexOf(".")).ToUpper()


            ' q=h selects the high-quality bicubic settings, q=l the high-speed ones, and any
            ' other value the GDI+ defaults.
            Select Case strQuality.ToLower()
                Case "h"
                    objGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                    objGraphics.SmoothingMode = SmoothingMode.HighQuality
                    objGraphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                    objGraphics.CompositingQuality = CompositingQuality.HighQuality
                Case "l"
                    objGraphics.InterpolationMode = InterpolationMode.Default
                    objGraphics.SmoothingMode = SmoothingMode.HighSpeed
                    objGraphics.PixelOffsetMode = PixelOffsetMode.HighSpeed
                    objGraphics.CompositingQuality = CompositingQuality.HighSpeed
                Case Else
                    objGraphics.InterpolationMode = InterpolationMode.Default
                    objGraphics.SmoothingMode = SmoothingMode.Default
                    objGraphics.PixelOffsetMode = PixelOffsetMode.Default
                    objGraphics.CompositingQuality = CompositingQuality.Default
            End Select

            ' The whole source is stretched into the target rectangle, so when both width and
            ' height are given the aspect ratio is not kept.
            objGraphics.DrawImage(objSourceImg, New RectangleF(0, 0, intNewImgWidth, intNewImgHeight))

            objMemoryStream = New System.IO.MemoryStream
            ' Output is always JPEG whatever the source format, and these encoded bytes are what
            ' gets cached.
            objBitmap.Save(objMemoryStream, System.Drawing.Imaging.ImageFormat.Jpeg)
            imageArray = objMemoryStream.ToArray
            If (strCacheKey <> "") Then
                DataCache.SetCache(strCacheKey, imageArray)
            End If

            Finally
                ' Cleanup runs even if drawing or encoding throws; the graphics and bitmap are
                ' disposed only if they were created.
                objSourceImg.Dispose()
                If objGraphics IsNot Nothing Then objGraphics.Dispose()
                If objBitmap IsNot Nothing Then objBitmap.Dispose()
            End Try
        End If

        ' Both the cached and the freshly rendered paths end here, and WriteTo copies the memory
        ' stream's whole buffer to the response.
        Response.ContentType = "image/jpeg"
        objMemoryStream.WriteTo(Response.OutputStream)
        Response.End()
    End Sub
    Public Function cb() As Boolean
        Return True
    End Function
    Private Function ThumbnailCallback() As Boolean
        Return False
    End Function
End Class
