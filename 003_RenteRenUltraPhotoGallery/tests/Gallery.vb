Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports MySqlConnector

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Steps the photo gallery's tests share: its page and module, its screens, albums, uploads and images.</summary>
Public Module Gallery
    Private ReadOnly page As Integer() = SiteClient.PageOf("RenteRen - UltraPhotoGallery")
    Public ReadOnly TabId As Integer = page(0)
    Public ReadOnly ModuleId As Integer = page(1)

    ''' <summary>The address of one of the gallery's screens (its control key), with more parameters.</summary>
    Public Function Url(ctl As String, Optional more As String = "") As String
        Return "/Default.aspx?tabid=" & TabId & If(ctl = "", "", "&mid=" & ModuleId & "&ctl=" & ctl) & more
    End Function

    ''' <summary>The name prefix of a control of a screen, as ASP.NET writes it.</summary>
    Public Function P(control As String) As String
        Return "ctr" & ModuleId & "$" & control & "$"
    End Function

    Public Function Host() As SiteClient
        Return New SiteClient().Login("host", "host")
    End Function

    ''' <summary>The site allows three items before activation: each test starts from an empty gallery.</summary>
    Public Sub ClearItems()
        SiteClient.Sql("DELETE FROM Renteren_upg_photo")
    End Sub

    Public Function Int(sql As String, ParamArray values As Object()) As Integer
        Return Convert.ToInt32(SiteClient.Sql(sql, values))
    End Function

    Public Function Str(sql As String, ParamArray values As Object()) As String
        Return Convert.ToString(SiteClient.Sql(sql, values))
    End Function

    Public Function Unique(name As String) As String
        Return name & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    ''' <summary>Creates a folder album through the add-album screen (with a presentation named in more, for nested albums) and gives its id.</summary>
    Public Function NewAlbum(c As SiteClient, title As String, Optional changes As Dictionary(Of String, String) = Nothing, Optional more As String = "") As Integer
        c.Get(Url("AddStdAlbum", more))
        Dim fields As New Dictionary(Of String, String) From {{P("AddStdAlbum") & "txtTitle", title}, {P("AddStdAlbum") & "txtDescription", "About " & title}}
        If changes IsNot Nothing Then
            For Each kv In changes
                fields(kv.Key) = kv.Value
            Next
        End If
        c.Submit(P("AddStdAlbum") & "btnSave", fields)
        Return Int("SELECT ItemId FROM Renteren_upg_album WHERE Title = @p0", title)
    End Function

    ''' <summary>Uploads one file through the classic upload screen into an album; gives the page's message.</summary>
    Public Function Upload(c As SiteClient, albumId As Integer, fileName As String, content As Byte()) As String
        c.Get(Url("ClassicUpload"))
        If Not c.Url.Contains("ctl=ClassicUpload") Then Return c.Url
        c.PostMultipart(P("ClassicUpload") & "btnUpload", New Dictionary(Of String, String) From {{P("ClassicUpload") & "cboParentAlbum", albumId.ToString()}}, "file1", fileName, content)
        Return Alert(c.Html)
    End Function

    ''' <summary>Posts the page back to a control with an argument (a page link, as __doPostBack does).</summary>
    Public Function PostBack(c As SiteClient, target As String, argument As String) As String
        Dim fields As Dictionary(Of String, String) = SiteClient.FormFields(c.Html)
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = argument
        Dim body As String = String.Join("&", fields.Select(Function(f) Web.HttpUtility.UrlEncode(f.Key) & "=" & Web.HttpUtility.UrlEncode(f.Value)))
        Return c.Post(New Uri(c.Url).PathAndQuery, "application/x-www-form-urlencoded", System.Text.Encoding.UTF8.GetBytes(body))
    End Function

    Public Function Alert(html As String) As String
        Dim m As Match = Regex.Match(html, "alert\('([^']*)'\)")
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

    ''' <summary>A PNG image of one color.</summary>
    Public Function Png(width As Integer, height As Integer, color As Color) As Byte()
        Using bmp As New Bitmap(width, height)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(color)
            End Using
            Using ms As New MemoryStream()
                bmp.Save(ms, Imaging.ImageFormat.Png)
                Return ms.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>A file in the site's folder (the portal's home is Portals/0).</summary>
    Public Function SitePath(relative As String) As String
        Return Path.Combine(SiteClient.SiteDir, relative)
    End Function

    Public Function AlbumFolder(albumId As Integer) As String
        Return SitePath("Portals/0/" & Str("SELECT ServerPath FROM Renteren_upg_album WHERE ItemId = @p0", albumId).Replace("\", "/"))
    End Function
End Module
