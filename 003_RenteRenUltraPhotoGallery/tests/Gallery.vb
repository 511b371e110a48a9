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

    Public Function MailFiles() As String()
        Return If(Directory.Exists(SitePath("mail")), Directory.GetFiles(SitePath("mail")), New String() {})
    End Function

    ''' <summary>The mails written since the pickup folder held the files given.</summary>
    Public Function NewMails(before As String()) As List(Of String)
        Return MailFiles().Except(before).Select(Function(f) File.ReadAllText(f)).ToList()
    End Function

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

    ''' <summary>The page and the module of one of the gallery's side modules (its definition's name after "RenteRen - ").</summary>
    Public Function SidePage(name As String) As Integer()
        Return SiteClient.PageOf("RenteRen - " & name)
    End Function

    ''' <summary>Uploads one file into an album and gives the new item's id.</summary>
    Public Function NewItem(c As SiteClient, albumId As Integer, fileName As String, content As Byte()) As Integer
        Upload(c, albumId, fileName, content)
        Return Int("SELECT MAX(ItemId) FROM Renteren_upg_photo WHERE AlbumId = @p0", albumId)
    End Function

    ''' <summary>A client API callback of a module control (its ID) on a page, as dnn.js posts it; gives the answer.</summary>
    Public Function Callback(c As SiteClient, address As String, control As String, argument As String) As String
        Return c.Post(address, "application/x-www-form-urlencoded", System.Text.Encoding.UTF8.GetBytes("__DNNCAPISCI=" & Uri.EscapeDataString(control) & "&__DNNCAPISCP=" & Uri.EscapeDataString(argument)))
    End Function

    ''' <summary>A value encrypted as the gallery's links carry it, under the given key or else the site's own (from its host GUID).</summary>
    Public Function Encrypted(value As String, Optional key As Byte() = Nothing) As String
        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
        des.Key = If(key, System.Security.Cryptography.SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(Str("SELECT SettingValue FROM HostSettings WHERE SettingName = 'GUID'"))).Take(8).ToArray())
        des.IV = des.Key
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(value)
        Return BitConverter.ToString(des.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
    End Function

    Public Sub SetSetting(moduleId As Integer, name As String, value As String)
        SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, @p1, @p2)", moduleId, name, value)
    End Sub

    ''' <summary>A JPEG of one color with an EXIF block (camera, taken date and, when latitude is given, a GPS position to the hundredth of a degree, south and west below zero).</summary>
    Public Function Jpeg(color As Color, taken As Date, Optional latitude As Double = Double.NaN, Optional longitude As Double = 0) As Byte()
        Dim image As Byte()
        Using bmp As New Bitmap(64, 48), ms As New MemoryStream()
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(color)
            End Using
            bmp.Save(ms, Imaging.ImageFormat.Jpeg)
            image = ms.ToArray()
        End Using
        Dim ascii As Func(Of String, Byte()) = Function(t) System.Text.Encoding.ASCII.GetBytes(t & ChrW(0))
        Dim degrees As Func(Of Double, Byte()) = Function(n) BitConverter.GetBytes(CInt(If(Double.IsNaN(n), 0, Math.Abs(n) * 100))).Concat(New Byte() {100, 0, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0}).ToArray()
        Dim exif As New List(Of Tuple(Of Integer, Integer, Integer, Byte())) From {Tuple.Create(&H9003, 2, 20, ascii(taken.ToString("yyyy:MM:dd HH:mm:ss")))}
        Dim gps As New List(Of Tuple(Of Integer, Integer, Integer, Byte())) From {
            Tuple.Create(1, 2, 2, ascii(If(latitude < 0, "S", "N"))), Tuple.Create(2, 5, 3, degrees(latitude)), Tuple.Create(3, 2, 2, ascii(If(longitude < 0, "W", "E"))), Tuple.Create(4, 5, 3, degrees(longitude))}
        Dim main As Func(Of Integer, Integer, List(Of Tuple(Of Integer, Integer, Integer, Byte()))) =
            Function(exifAt, gpsAt)
                Dim entries As New List(Of Tuple(Of Integer, Integer, Integer, Byte())) From {
                    Tuple.Create(&H10F, 2, 9, ascii("TestMake")), Tuple.Create(&H110, 2, 10, ascii("TestModel")), Tuple.Create(&H8769, 4, 1, BitConverter.GetBytes(exifAt))}
                If Not Double.IsNaN(latitude) Then entries.Add(Tuple.Create(&H8825, 4, 1, BitConverter.GetBytes(gpsAt)))
                Return entries
            End Function
        Dim size0 As Integer = Ifd(main(0, 0), 8).Length
        Dim exifIfd As Byte() = Ifd(exif, 8 + size0)
        Dim tiff As Byte() = New Byte() {&H49, &H49, &H2A, 0, 8, 0, 0, 0}.Concat(Ifd(main(8 + size0, 8 + size0 + exifIfd.Length), 8)).Concat(exifIfd) _
            .Concat(If(Not Double.IsNaN(latitude), Ifd(gps, 8 + size0 + exifIfd.Length), New Byte() {})).ToArray()
        Dim app1 As Byte() = System.Text.Encoding.ASCII.GetBytes("Exif" & ChrW(0) & ChrW(0)).Concat(tiff).ToArray()
        Return image.Take(2).Concat(New Byte() {&HFF, &HE1, CByte((app1.Length + 2) \ 256), CByte((app1.Length + 2) Mod 256)}).Concat(app1).Concat(image.Skip(2)).ToArray()
    End Function

    ''' <summary>One TIFF directory at an offset: its entries (tag, type, count, value), the values of more than 4 bytes after it.</summary>
    Private Function Ifd(entries As List(Of Tuple(Of Integer, Integer, Integer, Byte())), start As Integer) As Byte()
        Dim head As New List(Of Byte)(BitConverter.GetBytes(CUShort(entries.Count)))
        Dim data As New List(Of Byte)()
        For Each e In entries
            head.AddRange(BitConverter.GetBytes(CUShort(e.Item1)).Concat(BitConverter.GetBytes(CUShort(e.Item2))).Concat(BitConverter.GetBytes(e.Item3)))
            If e.Item4.Length <= 4 Then
                head.AddRange(e.Item4.Concat(New Byte(3 - e.Item4.Length) {}))
            Else
                head.AddRange(BitConverter.GetBytes(start + 2 + 12 * entries.Count + 4 + data.Count))
                data.AddRange(e.Item4)
                If data.Count Mod 2 = 1 Then data.Add(0)
            End If
        Next
        Return head.Concat(BitConverter.GetBytes(0)).Concat(data).ToArray()
    End Function
End Module
