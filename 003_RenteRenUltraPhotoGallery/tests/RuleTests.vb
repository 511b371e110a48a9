Imports System.Drawing
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Xml
Imports DnnSite.Tests
Imports Xunit

''' <summary>The rules the gallery's jobs rest on, through the running site.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Three uploads succeed across two albums, and the fourth is refused with a link to
    ''' activation, so the cap counts items of the whole site, not of one album. The About page then
    ''' reports the copy as unactivated.
    ''' </summary>
    <Fact>
    Public Sub TrialCap_CountsEveryItemOfTheSiteAndDeletingOneMakesRoom()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim a As Integer = NewAlbum(c, Unique("CapA")), b As Integer = NewAlbum(c, Unique("CapB"))
        Upload(c, a, "c1.png", Png(10, 10, Color.Red))
        Upload(c, a, "c2.png", Png(10, 10, Color.Red))
        Assert.Equal("1 item(s) added.", Upload(c, b, "c3.png", Png(10, 10, Color.Red)))
        Assert.Contains("ctl=Activate", Upload(c, b, "c4.png", Png(10, 10, Color.Red)))
        c.Get(Url("About"))
        Assert.Contains("unactivated copy", c.Html)
        ' The row is removed directly in the database; the title is the file name without its
        ' extension, as the queries in these tests assume. The freed slot lets the next upload
        ' succeed.
        SiteClient.Sql("DELETE FROM Renteren_upg_photo WHERE Title = 'c1'")
        Assert.Equal("1 item(s) added.", Upload(c, b, "c5.png", Png(10, 10, Color.Red)))
        ' before activation every presentation with a display control may be chosen (the edition filter applies only once activated)
        c.Get(Url("ModuleSettings"))
        ' The pattern matches inputs of both radio groups, rdoPresentations and
        ' rdoHtmlPresentations, so the count of 16 covers both lists together.
        Dim choices As MatchCollection = Regex.Matches(c.Html, "<input[^>]*name=""" & Regex.Escape(P("ModuleSettings")) & "rdo(Html)?Presentations""[^>]*>")
        Assert.Equal(16, choices.Count)
        Assert.DoesNotContain(choices.Cast(Of Match)(), Function(m) m.Value.Contains("disabled"))
        ' Items are cleared again so later tests start below the cap.
        ClearItems()
    End Sub

    <Fact>
    Public Sub AlbumRights_InACommunityTheGalleryRolesSeeEveryAlbumAndOthersOnlyTheirOwn()
        Dim c As SiteClient = Host()
        ' Every album is removed, so the guest owns none and must create one before uploading.
        SiteClient.Sql("DELETE FROM Renteren_upg_album")
        Dim hosts As String = Unique("Hosts")
        ' The first checkbox of the role picker grants the album to that role.
        NewAlbum(c, hosts, New Dictionary(Of String, String) From {{P("AddStdAlbum") & "ucRolePicker$rptRoles$ctl01$chkPermission", "on"}})
        ' REPLACE INTO overwrites any existing row for the same module and setting name, so the
        ' mode and role take effect even if they were already set.
        SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, 'GalleryMode', '2'), (@p0, 'AuthorizedRoles', 'Subscribers')", ModuleId)
        Try
            ' the user's Subscribers role manages the gallery; the guest may only use albums of the guest's own
            Dim member As SiteClient = New SiteClient().Login("user", "user")
            member.Get(Url("ClassicUpload"))
            Assert.Contains(hosts, member.Html)
            Dim guest As SiteClient = New SiteClient().Login("guest", "guest")
            guest.Get(Url("ClassicUpload"))
            ' With no album of its own, the guest is redirected to quick album creation instead of
            ' the upload page.
            Assert.Contains("ctl=QuickCreateAlbum", guest.Url)
            guest.Submit(P("QuickCreateAlbum") & "btnQuicklyCreate")
            Assert.Contains("ctl=ClassicUpload", guest.Url)
            Assert.Contains("Guest Member", guest.Html)
            Assert.DoesNotContain(hosts, guest.Html)
        Finally
            ' All settings of the module are deleted, not just the two written above, so other
            ' tests see the defaults file.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
        End Try
    End Sub

    <Fact>
    Public Sub MediaTypes_AnItemOfAKindTheGalleryDoesNotTakeIsRefused()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Kinds"))
        SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, 'SupportAudios', 'True')", ModuleId)
        Try
            c.Get(Url("AddFromHTML"))
            c.Submit(P("AddFromHTML") & "btnUpload", New Dictionary(Of String, String) From {{P("AddFromHTML") & "txtTitle", "Film"}, {P("AddFromHTML") & "txtHtmlContent", "<embed src=""film.swf"" />"}})
            ' The Flash embed leaves no row, so it counts as a refused kind here.
            Assert.Equal(0, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE Title = 'Film'"))
            c.Submit(P("AddFromHTML") & "btnUpload", New Dictionary(Of String, String) From {{P("AddFromHTML") & "txtTitle", "Tune"}, {P("AddFromHTML") & "txtHtmlContent", "<embed src=""tune.mp3"" />"}, {P("AddFromHTML") & "rdoMediaType", "audio"}})
            ' Marked as audio while SupportAudios is on, the embed is stored with media type 4.
            Assert.Equal(4, Int("SELECT MediaType FROM Renteren_upg_photo WHERE Title = 'Tune'"))
            Assert.Contains("is not a supported file", Upload(c, album, "notes.txt", System.Text.Encoding.UTF8.GetBytes("text")))
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
        End Try
        ClearItems()
    End Sub

    <Fact>
    Public Sub Zip_OnlyItsMediaEntriesInsideTheAlbumAreAdded()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Zip"))
        Dim zip As New MemoryStream()
        ' The stream is left open because disposing the archive writes its central directory, so
        ' ToArray is read only after this block ends.
        Using z As New ZipArchive(zip, ZipArchiveMode.Create, True)
            For Each name As String In {"inside.png", "readme.txt", "../outside.png"}
                Using s As Stream = z.CreateEntry(name).Open()
                    Dim bytes As Byte() = Png(12, 12, Color.Teal)
                    s.Write(bytes, 0, bytes.Length)
                End Using
            Next
        End Using
        Assert.Equal("1 item(s) added.", Upload(c, album, "mixed.zip", zip.ToArray()))
        ' GROUP_CONCAT joins all titles of the album with commas, so a result of exactly "inside"
        ' proves that neither the text file nor the entry whose path climbs out of the folder was
        ' added.
        Assert.Equal("inside", Str("SELECT GROUP_CONCAT(Title) FROM Renteren_upg_photo WHERE AlbumId = @p0", album))
        ' The uploaded archive itself is not kept in the album folder.
        Assert.False(File.Exists(Path.Combine(AlbumFolder(album), "mixed.zip")))
        ClearItems()
    End Sub

    <Fact>
    Public Sub Defaults_AModuleWithoutSettingsUsesTheDefaultsFile()
        Dim c As SiteClient = Host()
        ' With no settings rows, every value on the pages below must come from the defaults file.
        SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
        Dim defaults As New XmlDocument()
        defaults.Load(SitePath("DesktopModules/UltraMediaGallery/UMGDefaults.xml"))
        Dim value As Func(Of String, String) = Function(key) defaults.SelectSingleNode("//Property[@name='" & key & "']").InnerText
        c.Get(Url("AddStdAlbum"))
        Dim fields As Dictionary(Of String, String) = SiteClient.FormFields(c.Html)
        Assert.Equal(value("AlbumLogoWidth"), fields(P("AddStdAlbum") & "txtThumbnailWidth"))
        Assert.Equal(value("AlbumLogoHeight"), fields(P("AddStdAlbum") & "txtThumbnailHeight"))
        c.Get(Url("ModuleSettings"))
        fields = SiteClient.FormFields(c.Html)
        Assert.Equal(value("FirstSortingField"), fields(P("ModuleSettings") & "cboFirstSortingField"))
        Assert.Equal(value("SortOrder"), fields(P("ModuleSettings") & "cboOrder"))
        ' The assertion treats the checkbox field's presence among the form fields as its checked
        ' state and compares that with the default value "True".
        Assert.Equal(value("SupportVideos") = "True", fields.ContainsKey(P("ModuleSettings") & "chkSupportVideos"))
        Assert.Equal(value("PreferedPresentation"), fields(P("ModuleSettings") & "rdoPresentations"))
    End Sub

End Class
