Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

''' <summary>Each job of the gallery, through the running site as a user does it.</summary>
Public Class JobTests

    Private Shared Function Feed(name As String, ParamArray items As String()) As String
        Dim xml As String = "<?xml version=""1.0""?><rss version=""2.0"" xmlns:media=""http://search.yahoo.com/mrss/""><channel><title>Feed</title><image><title>" & name & "</title><url></url></image>"
        For Each item As String In items
            ' Each item's PNG is written before the feed names it, and both the content and
            ' thumbnail entries point to that one file.
            File.WriteAllBytes(SitePath("Portals/0/" & item & ".png"), Png(40, 30, Color.Olive))
            Dim address As String = SiteClient.BaseUrl & "/Portals/0/" & item & ".png"
            xml &= "<item><title>" & item & "</title><media:content url=""" & address & """ /><media:thumbnail url=""" & address & """ width=""40"" height=""30"" /></item>"
        Next
        File.WriteAllText(SitePath("Portals/0/" & name & ".xml"), xml & "</channel></rss>")
        Return SiteClient.BaseUrl & "/Portals/0/" & name & ".xml"
    End Function

    <Fact>
    Public Sub Albums_CreateNestReorderEditDeleteAndImportAFeed()
        Dim c As SiteClient = Host()
        ' Albums are cleared here as well as items, so the title lookups in NewAlbum and the
        ' 'FeedOne' lookup each find a single row.
        SiteClient.Sql("DELETE FROM Renteren_upg_album")
        Dim a As Integer = NewAlbum(c, Unique("A"), New Dictionary(Of String, String) From {
            {P("AddStdAlbum") & "txtThumbnailWidth", "80"}, {P("AddStdAlbum") & "txtThumbnailHeight", "60"},
            {P("AddStdAlbum") & "chkNeedApproval", "on"}, {P("AddStdAlbum") & "ucRolePicker$rptRoles$ctl01$chkPermission", "on"}})
        Dim b As Integer = NewAlbum(c, Unique("B"))
        ' The parent is chosen through lstParentAlbums, and the presentation parameter rides on
        ' the add-album address via NewAlbum's more argument.
        Dim sub1 As Integer = NewAlbum(c, Unique("C"), New Dictionary(Of String, String) From {{P("AddStdAlbum") & "lstParentAlbums", a.ToString()}}, "&Presentation=MediaLibrary")
        Assert.Equal(80, Int("SELECT TnWidth FROM Renteren_upg_album WHERE ItemId = @p0", a))
        Assert.Equal(1, Int("SELECT NeedApproval FROM Renteren_upg_album WHERE ItemId = @p0", a))
        Assert.Equal("Administrators,Registered Users", Str("SELECT ComposeRoles FROM Renteren_upg_album WHERE ItemId = @p0", a))
        Assert.Equal(a, Int("SELECT ParentId FROM Renteren_upg_album WHERE ItemId = @p0", sub1))
        ' The nested album's folder gets its thumbs subfolder as soon as the album is created.
        Assert.True(Directory.Exists(Path.Combine(AlbumFolder(sub1), "thumbs")))

        c.Get(Url("Albums"))
        ' Before any reordering, the albums list shows a ahead of b.
        Assert.True(c.Html.IndexOf(Str("SELECT Title FROM Renteren_upg_album WHERE ItemId = @p0", a)) < c.Html.IndexOf(Str("SELECT Title FROM Renteren_upg_album WHERE ItemId = @p0", b)))
        ' Posts the form with no button and only the drag field. After the move "0/1", a's
        ' SortOrder is greater than b's.
        c.Submit(Nothing, New Dictionary(Of String, String) From {{P("Albums") & "txtApplyDrag", "0/1"}})
        Assert.True(Int("SELECT SortOrder FROM Renteren_upg_album WHERE ItemId = @p0", a) > Int("SELECT SortOrder FROM Renteren_upg_album WHERE ItemId = @p0", b))
        ' the save callback changes an album only for one who may manage it
        Callback(c, Url("Albums"), "Albums", "save|" & b & "|Kept|Mine")
        Callback(New SiteClient().Login("user", "user"), Url("Albums"), "Albums", "save|" & b & "|Taken|Not mine")
        Assert.Equal("Kept|Mine", Str("SELECT CONCAT(Title, '|', Description) FROM Renteren_upg_album WHERE ItemId = @p0", b))

        c.Get(Url("EditStdAlbum", "&AlbumId=" & a))
        ' The logo is saved under its own file name, and a copy lands in the album folder's tn
        ' subfolder.
        c.PostMultipart(P("Edit_EditStdAlbum") & "btnUploadLogo", Nothing, P("Edit_EditStdAlbum") & "fileLogo", "logo.png", Png(200, 100, Color.Red))
        Assert.Equal("logo.png", Str("SELECT Logo FROM Renteren_upg_album WHERE ItemId = @p0", a))
        Assert.True(File.Exists(Path.Combine(AlbumFolder(a), "tn/logo.png")))
        c.Submit(P("Edit_EditStdAlbum") & "btnSave", New Dictionary(Of String, String) From {{P("Edit_EditStdAlbum") & "txtTitle", "Renamed"}, {"__dnnVariable", "{""selectedItem"":""3""}"}})
        Assert.Equal("Renamed", Str("SELECT Title FROM Renteren_upg_album WHERE ItemId = @p0", a))
        Assert.Equal(3, Int("SELECT Owner FROM Renteren_upg_album WHERE ItemId = @p0", a))

        ' a user who may not manage the album cannot delete it
        Dim member As SiteClient = New SiteClient().Login("user", "user")
        member.Get(Url("Albums"))
        member.Submit(Regex.Match(member.Html, "<input[^>]*name=""([^""]*imgDelete)""[^>]*title=""" & b & """").Groups(1).Value)
        Assert.Equal(1, Int("SELECT COUNT(*) FROM Renteren_upg_album WHERE ItemId = @p0", b))
        c.Get(Url("Albums"))
        Dim delete As Match = Regex.Match(c.Html, "<input[^>]*name=""([^""]*imgDelete)""[^>]*title=""" & b & """")
        c.Submit(delete.Groups(1).Value)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM Renteren_upg_album WHERE ItemId = @p0", b))

        c.Get(Url("AddRssAlbum"))
        ' The form prefix uses the control's own casing (AddRSSAlbum), which differs from the ctl
        ' key in the address.
        c.Submit(P("AddRSSAlbum") & "btnSave", New Dictionary(Of String, String) From {{P("AddRSSAlbum") & "txtRssUrl", Feed("FeedOne", "f1", "f2")}})
        Dim feedAlbum As Integer = Int("SELECT ItemId FROM Renteren_upg_album WHERE Title = 'FeedOne'")
        Assert.Equal(2, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE AlbumId = @p0", feedAlbum))
        ' Rewrites FeedOne with a third item, so a refresh has exactly one new entry to find.
        Feed("FeedOne", "f1", "f2", "f3")
        c.Get(Url("EditRssAlbum", "&AlbumId=" & feedAlbum))
        ' The refresh reports only items not yet in the album, hence "1 new photos".
        Assert.Equal("1 new photos", Alert(c.Submit(P("EditRssAlbum") & "cmdRefreshNow", Nothing, False)))
        Assert.Equal("f1,f2,f3", Str("SELECT GROUP_CONCAT(Title ORDER BY Title) FROM Renteren_upg_photo WHERE AlbumId = @p0", feedAlbum))
        c.Submit(P("EditRssAlbum") & "btnSave", New Dictionary(Of String, String) From {{P("EditRssAlbum") & "txtRssUrl", Feed("FeedTwo", "g1", "g2", "g3")}})
        Assert.Equal("g1,g2,g3", Str("SELECT GROUP_CONCAT(Title ORDER BY Title) FROM Renteren_upg_photo WHERE AlbumId = @p0", feedAlbum))
        ' a feed without an image block names the album after its channel
        Dim bare As String = Feed("Bare", "n1")
        ' Strips the image block from the file Feed just wrote. The feed is a single line, so the
        ' non-newline "." in the pattern still spans the block.
        File.WriteAllText(SitePath("Portals/0/Bare.xml"), Regex.Replace(File.ReadAllText(SitePath("Portals/0/Bare.xml")), "<image>.*</image>", ""))
        c.Get(Url("AddRssAlbum"))
        c.Submit(P("AddRSSAlbum") & "btnSave", New Dictionary(Of String, String) From {{P("AddRSSAlbum") & "txtRssUrl", bare}})
        Assert.Equal("Feed", Str("SELECT Title FROM Renteren_upg_album WHERE RssUrl = @p0", bare))
        ' Only items are cleared; the albums made here stay until the next test that deletes them.
        ClearItems()
    End Sub

    <Fact>
    Public Sub Uploads_ClassicServerFileUrlHtmlAndCopyPaste()
        Dim c As SiteClient = Host()
        ' The classic upload first, then three more items later; clearing in between keeps the
        ' gallery under its three-item limit.
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Up"))
        Assert.Equal("1 item(s) added.", Upload(c, album, "one.png", Png(640, 480, Color.Blue)))
        ' The thumbnail sits in the album's thumbs subfolder under the name the gallery gives the
        ' stored file.
        Assert.True(File.Exists(Path.Combine(AlbumFolder(album), "thumbs/1.one.png")))

        ClearItems()
        File.WriteAllBytes(SitePath("Portals/0/server.png"), Png(30, 30, Color.Gray))
        c.Get(Url("ChooseFile"))
        ' Moves the server file into the chosen list, using the option value found in the page
        ' that ends in /server.png.
        c.Submit(P("ChooseFile") & "btnRight", New Dictionary(Of String, String) From {{P("ChooseFile") & "lstFiles", Regex.Match(c.Html, "value=""([^""]*/server\.png)""").Groups(1).Value}})
        c.Submit(P("ChooseFile") & "btnUpload", New Dictionary(Of String, String) From {{P("ChooseFile") & "cboParentAlbum", album.ToString()}})
        Assert.Equal("1 item(s) added.", Alert(c.Html))
        File.WriteAllBytes(SitePath("Portals/0/remote.png"), Png(30, 20, Color.Gray))
        c.Get(Url("AddFromURL"))
        ' The address goes in a field named plainly "file", without the control prefix.
        c.Submit(P("AddFromURL") & "btnUpload", New Dictionary(Of String, String) From {{P("AddFromURL") & "cboParentAlbum", album.ToString()}, {"file", SiteClient.BaseUrl & "/Portals/0/remote.png"}})
        Assert.Equal("1 item(s) added.", Alert(c.Html))
        SetSetting(ModuleId, "SupportVideos", "True")
        c.Get(Url("AddFromHTML"))
        c.Submit(P("AddFromHTML") & "btnUpload", New Dictionary(Of String, String) From {{P("AddFromHTML") & "txtTitle", "Clip"}, {P("AddFromHTML") & "txtHtmlContent", "<embed src=""" & SiteClient.BaseUrl & "/clip.swf"" />"}})
        ' The embed is stored as MediaType 2; the other items are titled after their file names
        ' without the extension.
        Assert.Equal(2, Int("SELECT MediaType FROM Renteren_upg_photo WHERE Title = 'Clip'"))
        Assert.Equal("Clip,remote,server", Str("SELECT GROUP_CONCAT(Title ORDER BY Title) FROM Renteren_upg_photo WHERE AlbumId = @p0", album))

        ' the applet's uploads (jUpload.aspx) leave a blank description; the cap leaves room for two of them
        SiteClient.Sql("DELETE FROM Renteren_upg_photo WHERE Title = 'Clip'")
        ' Every remaining item (server and remote) gets a blank description, so both count for the
        ' paste that follows.
        SiteClient.Sql("UPDATE Renteren_upg_photo SET Description = ' '")
        c.Get(Url("CopyAndPaste"))
        ' The first row's title, description and tags apply to each matching item. The tags are
        ' stored split at the comma and trimmed, as "sea,sun".
        c.Submit(P("CopyAndPaste") & "btnSave", New Dictionary(Of String, String) From {{"title1", "Pasted"}, {"description1", "Pasted text"}, {"tag1", "sea, sun"}})
        Assert.Equal("2 images updated", Alert(c.Html))
        Assert.Equal(2, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE Title = 'Pasted'"))
        Assert.Equal("sea,sun", Str("SELECT GROUP_CONCAT(DISTINCT t.Tag ORDER BY t.Tag) FROM Renteren_upg_tag t JOIN Renteren_upg_phototag pt ON pt.TagId = t.ItemId JOIN Renteren_upg_photo p ON p.ItemId = pt.PhotoId"))
        ' another user's upload keeps its own details
        SiteClient.Sql("UPDATE Renteren_upg_photo SET Description = ' ', CreatedByUser = 3")
        ' With both items now owned by user 3, the host's paste updates none of them.
        c.Submit(P("CopyAndPaste") & "btnSave", New Dictionary(Of String, String) From {{"title1", "Again"}, {"description1", ""}, {"tag1", ""}})
        Assert.Equal("0 images updated", Alert(c.Html))
        ' Removing the module's settings turns SupportVideos back off for the tests that follow.
        SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
        ClearItems()
    End Sub

    <Fact>
    Public Sub Manage_PagesFiltersReordersSavesThroughTheCallbackSynchronizesAndDeletes()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Man"))
        Upload(c, album, "m1.png", Png(60, 40, Color.Red))
        ' synchronizing picks up the files newer than the album's last change (its first item)
        Threading.Thread.Sleep(1100)
        ' Written into the album folder after a pause of more than a second, so its time is later
        ' than the first upload's.
        File.WriteAllBytes(Path.Combine(AlbumFolder(album), "synced.png"), Png(60, 40, Color.Blue))
        c.Get(Url("Manage", "&AlbumId=" & album))
        c.Submit(P("Manage") & "imgSync")
        Assert.Equal(1, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE AlbumId = @p0 AND Src = 'synced.png'", album))
        ' The album now holds three items: m1, synced and m2.
        Upload(c, album, "m2.png", Png(60, 40, Color.Red))
        c.Get(Url("Manage", "&AlbumId=" & album))
        ' With a page size of 2, three items make two pages. The numeric pager writes the second
        ' page's link text as 2.
        c.Submit(P("Manage") & "cboPageSize", New Dictionary(Of String, String) From {{P("Manage") & "cboPageSize", "2"}}, False)
        Assert.Contains(">2</a>", c.Html)
        Assert.Equal(2, Regex.Matches(c.Html, "name=""[^""]*imgDelete""").Count)
        ' Argument "1" is the 0-based index of the second page, as NumericPagination's links carry
        ' it; that page holds the one remaining item.
        PostBack(c, P("Manage") & "ucNumericPagination", "1")
        Assert.Equal(1, Regex.Matches(c.Html, "name=""[^""]*imgDelete""").Count)
        c.Submit(P("Manage") & "cboMediaType", New Dictionary(Of String, String) From {{P("Manage") & "cboMediaType", "2"}}, False)
        Assert.Equal(0, Regex.Matches(c.Html, "name=""[^""]*imgDelete""").Count)
        ' Switching back to type 1 with a page size of 10 shows all three items on one page.
        c.Submit(P("Manage") & "cboMediaType", New Dictionary(Of String, String) From {{P("Manage") & "cboMediaType", "1"}, {P("Manage") & "cboPageSize", "10"}}, False)
        Assert.Equal(3, Regex.Matches(c.Html, "name=""[^""]*imgDelete""").Count)

        ' Takes the item with the highest SortOrder. The drag "0/2" then moves it to the last
        ' place, where it ends with the lowest SortOrder.
        Dim first As Integer = Int("SELECT ItemId FROM Renteren_upg_photo WHERE AlbumId = @p0 ORDER BY SortOrder DESC LIMIT 1", album)
        c.Submit(Nothing, New Dictionary(Of String, String) From {{P("Manage") & "txtApplyDrag", "0/2"}})
        Assert.Equal(first, Int("SELECT ItemId FROM Renteren_upg_photo WHERE AlbumId = @p0 ORDER BY SortOrder LIMIT 1", album))

        ' A raw callback post with the argument save|id|title|description|tags; the
        ' comma-separated tags are stored split and trimmed.
        c.Post(Url("Manage", "&AlbumId=" & album), "application/x-www-form-urlencoded",
               System.Text.Encoding.UTF8.GetBytes("__DNNCAPISCI=Manage&__DNNCAPISCP=" & Web.HttpUtility.UrlEncode("save|" & first & "|Harbour|At dawn|boats, sea")))
        Assert.Equal("Harbour|At dawn", Str("SELECT CONCAT(Title, '|', Description) FROM Renteren_upg_photo WHERE ItemId = @p0", first))
        Assert.Equal("boats,sea", Str("SELECT GROUP_CONCAT(t.Tag ORDER BY t.Tag) FROM Renteren_upg_tag t JOIN Renteren_upg_phototag pt ON pt.TagId = t.ItemId WHERE pt.PhotoId = @p0", first))
        ' a user who may not manage the album leaves its photo as it is
        Callback(New SiteClient().Login("user", "user"), Url("Manage", "&AlbumId=" & album), "Manage", "save|" & first & "|Taken|Not mine|")
        ' The member's callback at the line above leaves the title and description the host saved.
        Assert.Equal("Harbour|At dawn", Str("SELECT CONCAT(Title, '|', Description) FROM Renteren_upg_photo WHERE ItemId = @p0", first))

        c.Get(Url("Manage", "&AlbumId=" & album))
        ' The delete button is matched by its title attribute, which holds the item id.
        c.Submit(Regex.Match(c.Html, "<input[^>]*name=""([^""]*imgDelete)""[^>]*title=""" & first & """").Groups(1).Value)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE ItemId = @p0", first))
        ClearItems()
    End Sub

    <Fact>
    Public Sub EditPhoto_TitleTagsLinkRotateLogoAndMove()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Ed"))
        Dim other As Integer = NewAlbum(c, Unique("Ot"))
        Upload(c, album, "wide.png", Png(80, 40, Color.Red))
        Dim photo As Integer = Int("SELECT ItemId FROM Renteren_upg_photo WHERE AlbumId = @p0", album)
        c.Get(Url("EditPhoto", "&PhotoId=" & photo))
        ' Rotating the 80x40 image by a quarter turn swaps its sides, so the stored file becomes
        ' 40 wide.
        c.Submit(P("EditPhoto") & "lnkRotateRight", Nothing, False)
        ' The Using block disposes the image, so the file is not held open when the photo is moved
        ' later.
        Using img As Image = Image.FromFile(Path.Combine(AlbumFolder(album), "1.wide.png"))
            Assert.Equal(40, img.Width)
        End Using
        ' Makes the photo's stored file name the album's logo.
        c.Submit(P("EditPhoto") & "lnkAlbumLogo", Nothing, False)
        Assert.Equal("1.wide.png", Str("SELECT Logo FROM Renteren_upg_album WHERE ItemId = @p0", album))
        ' the description given in the HTML editor is stored as typed
        c.Submit(P("EditPhoto") & "rdoHtml", New Dictionary(Of String, String) From {{P("EditPhoto") & "DescriptionMode", "rdoHtml"}}, False)
        c.Submit(P("EditPhoto") & "btnSave", New Dictionary(Of String, String) From {
            {P("EditPhoto") & "txtTitle", "Lighthouse"}, {P("EditPhoto") & "ctlTagPicker$txtTag", "coast, light"}, {P("EditPhoto") & "ctlLink", "http://example.test/more"}, {P("EditPhoto") & "ctlDescription", "It's & more"}})
        Assert.Equal("Lighthouse|http://example.test/more|It's & more", Str("SELECT CONCAT(Title, '|', Link, '|', Description) FROM Renteren_upg_photo WHERE ItemId = @p0", photo))
        Assert.Equal("coast,light", Str("SELECT GROUP_CONCAT(t.Tag ORDER BY t.Tag) FROM Renteren_upg_tag t JOIN Renteren_upg_phototag pt ON pt.TagId = t.ItemId WHERE pt.PhotoId = @p0", photo))
        ' The gallery's main view shows the new title.
        c.Get(Url(""))
        Assert.Contains("Lighthouse", c.Html)
        c.Get(Url("EditPhoto", "&PhotoId=" & photo))
        ' Moving the item puts its file, under the same name, into the other album's folder.
        c.Submit(P("EditPhoto") & "btnMove", New Dictionary(Of String, String) From {{P("EditPhoto") & "cboParentAlbum", other.ToString()}})
        Assert.Equal(other, Int("SELECT AlbumId FROM Renteren_upg_photo WHERE ItemId = @p0", photo))
        Assert.True(File.Exists(Path.Combine(AlbumFolder(other), "1.wide.png")))
        ' a download kept in the cloud is deleted there and the photo no longer names it
        Dim bucket As String = Unique("dl")
        ' The bucket is a folder under the site's s3 directory, and the photo's ResName addresses
        ' the file through the running site.
        Directory.CreateDirectory(SitePath("s3/" & bucket))
        File.WriteAllBytes(SitePath("s3/" & bucket & "/raw.png"), Png(20, 20, Color.Red))
        ' The Finally block below removes these keys even when the detach fails, so no later test
        ' sees them.
        SiteClient.Sql("REPLACE INTO HostSettings (SettingName, SettingValue) VALUES ('AWS_AccessKeyId_UMG', 'local-s3-access-key'), ('AWS_SecretAccessKey_UMG', 'local-s3-secret-key')")
        SiteClient.Sql("UPDATE Renteren_upg_photo SET ResName = @p1, ResOriginalName = 'raw.png', AWS_ResKey = 'raw.png', AWS_Bucket = @p2 WHERE ItemId = @p0", photo, SiteClient.BaseUrl & "/s3/" & bucket & "/raw.png", bucket)
        Try
            c.Get(Url("EditPhoto", "&PhotoId=" & photo))
            c.Submit(P("EditPhoto") & "lnkDetach", Nothing, False)
        Finally
            SiteClient.Sql("DELETE FROM HostSettings WHERE SettingName LIKE 'AWS\_%'")
        End Try
        ' Detaching deletes the object from the bucket and empties both ResName and AWS_ResKey;
        ' IFNULL turns a NULL into an empty string, so "|" means both are cleared.
        Assert.False(File.Exists(SitePath("s3/" & bucket & "/raw.png")))
        Assert.Equal("|", Str("SELECT CONCAT(IFNULL(ResName, ''), '|', IFNULL(AWS_ResKey, '')) FROM Renteren_upg_photo WHERE ItemId = @p0", photo))
        ClearItems()
    End Sub

    <Fact>
    Public Sub Approve_AnItemUploadedIntoAnAlbumWithApprovalWaitsAndIsApprovedOrRejected()
        Dim c As SiteClient = Host()
        ClearItems()
        ' An album that needs approval, with the first role box ticked in both role pickers.
        Dim album As Integer = NewAlbum(c, Unique("Ap"), New Dictionary(Of String, String) From {
            {P("AddStdAlbum") & "chkNeedApproval", "on"}, {P("AddStdAlbum") & "ucRolePicker$rptRoles$ctl01$chkPermission", "on"},
            {P("AddStdAlbum") & "ucRolePicker2$rptRoles$ctl01$chkPermission", "on"}})
        ' the member may edit the module (its Subscribers role), but only administrators approve in this album
        SiteClient.Sql("INSERT INTO ModulePermission (ModuleID, PermissionKey, RoleID) VALUES (@p0, 'EDIT', 2)", ModuleId)
        ' A snapshot of the mail folder taken before the uploads, so NewMails counts only the
        ' mails these uploads send.
        Dim mails As String() = MailFiles()
        Try
            Dim member As SiteClient = New SiteClient().Login("user", "user")
            ' The member uploads with the EDIT permission granted above. The Finally block revokes
            ' it even if an upload throws.
            Upload(member, album, "a.png", Png(20, 20, Color.Red))
            Upload(member, album, "b.png", Png(20, 20, Color.Blue))
        Finally
            SiteClient.Sql("DELETE FROM ModulePermission WHERE ModuleID = @p0 AND PermissionKey = 'EDIT' AND RoleID = 2", ModuleId)
        End Try
        ' Both uploads wait unapproved.
        Assert.Equal(2, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE AlbumId = @p0 AND Approved = 0", album))
        ' the album's moderators hear of each upload that waits for them
        Assert.Equal(2, NewMails(mails).Where(Function(m) m.Contains("To: admin@localhost") AndAlso m.Contains("waiting for approval")).Count())
        Dim a As Integer = Int("SELECT ItemId FROM Renteren_upg_photo WHERE Title = 'a'"), b As Integer = Int("SELECT ItemId FROM Renteren_upg_photo WHERE Title = 'b'")
        c.Get(Url(""))
        ' Unapproved items do not appear in the gallery's view.
        Assert.DoesNotContain(">a<", c.Html)
        c.Get(Url("Approve"))
        ' The approve button is found by its title, which holds the item id.
        c.Submit(Regex.Match(c.Html, "<input[^>]*name=""([^""]*imgApprove)""[^>]*title=""" & a & """").Groups(1).Value)
        Assert.Equal(1, Int("SELECT Approved FROM Renteren_upg_photo WHERE ItemId = @p0", a))
        ' Uses the page returned by the approval, which still lists b; deleting from the approval
        ' screen removes the item entirely.
        c.Submit(Regex.Match(c.Html, "<input[^>]*name=""([^""]*imgDelete)""[^>]*title=""" & b & """").Groups(1).Value)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE ItemId = @p0", b))
        ClearItems()
    End Sub

    <Fact>
    Public Sub Settings_AreSavedTheOwnersShareLinkIsShownAndTheWizardSavesPresentationSizeAndSource()
        Dim c As SiteClient = Host()
        Dim s As String = P("ModuleSettings")
        Try
            c.Get(Url("ModuleSettings"))
            c.Submit(s & "btnUpdate", New Dictionary(Of String, String) From {
                {s & "txtGalleryWidth", "640"}, {s & "txtGalleryHeight", "480"}, {s & "cboFirstSortingField", "Title"}, {s & "cboOrder", "Ascending"},
                {s & "cboModuleUserQuota", "20"}, {s & "cboWatermarkPosition", "Center"}, {s & "Mode", "rdoPersonalGallery"}})
            Dim setting As Func(Of String, String) = Function(name) Str("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = @p1", ModuleId, name)
            Assert.Equal("640x480", setting("GalleryWidth") & "x" & setting("GalleryHeight"))
            Assert.Equal("Title Ascending Center 20 1", String.Join(" ", setting("FirstSortingField"), setting("SortOrder"), setting("WatermarkPosition"), setting("UserQuota"), setting("GalleryMode")))
            ' The media-kind settings are written by this save too, though the form posts neither
            ' box.
            Assert.Equal("True False", setting("SupportImages") & " " & setting("SupportVideos"))

            Dim member As SiteClient = New SiteClient().Login("user", "user")
            member.Get(Url("SharePG"))
            ' In a personal gallery the member's share link carries his user key, 3.
            Assert.Contains("UserKey=3", member.Html)

            c.Get(Url("WizardStep1"))
            c.Submit(P("WizardStep1") & "rdoSimpleFlash", New Dictionary(Of String, String) From {{P("WizardStep1") & "Category", "rdoSimpleFlash"}}, False)
            ' Going to the next step with a category picked but no presentation gives this alert,
            ' with its text as it stands.
            Assert.Equal("Select apresentation", Alert(c.Submit(P("WizardStep1") & "btnNextStep")))
            c.Submit(P("WizardStep1") & "rdoHtml", New Dictionary(Of String, String) From {{P("WizardStep1") & "Category", "rdoHtml"}}, False)
            c.Submit(P("WizardStep1") & "btnNextStep", New Dictionary(Of String, String) From {{P("WizardStep1") & "rdoPresentations", "18"}})
            Assert.Contains("ctl=WizardStep2", c.Url)
            Assert.Equal("18 0", setting("PreferedPresentation") & " " & setting("GalleryMode"))
            c.Submit(P("WizardStep2") & "btnNextStep", New Dictionary(Of String, String) From {{P("WizardStep2") & "txtGalleryWidth", "700"}, {P("WizardStep2") & "txtGalleryHeight", "500"}})
            Assert.Equal("700x500", setting("GalleryWidth") & "x" & setting("GalleryHeight"))
            ' Step 3 without a source gives an alert; choosing the RSS subscription then leads to
            ' the add-feed-album screen.
            Assert.Equal("Select source", Alert(c.Submit(P("WizardStep3") & "btnNextStep")))
            c.Submit(P("WizardStep3") & "btnNextStep", New Dictionary(Of String, String) From {{P("WizardStep3") & "Source", "rbRssSubscription"}})
            Assert.Contains("ctl=AddRssAlbum", c.Url)
        Finally
            ' The module's settings are removed even when an assertion fails, so other tests start
            ' from the defaults.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsNotActivatedAndActivationIsRefused()
        Dim c As SiteClient = Host()
        c.Get(Url("About"))
        Assert.Contains("unactivated copy", c.Html)
        c.Get(Url("Activate"))
        ' An empty serial produces no failure message at all.
        c.Submit(P("Activate") & "cmdUpdate", New Dictionary(Of String, String) From {{P("Activate") & "txtSerialNo", ""}})
        Assert.DoesNotContain("activate this product", c.Html)
        c.Submit(P("Activate") & "cmdUpdate", New Dictionary(Of String, String) From {{P("Activate") & "txtSerialNo", "UMG-1234-5678"}})
        Assert.Contains("Failed to activate this product!", c.Html)
        c.Get(Url("About"))
        Assert.Contains("unactivated copy", c.Html)
    End Sub

    <Fact>
    Public Sub Gallery_EachPresentationShowsTheAlbumAndItsAppearanceIsUsed()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Show"))
        Upload(c, album, "harbour.png", Png(80, 60, Color.Navy))
        Upload(c, album, "meadow.png", Png(80, 60, Color.Green))
        ' Every listed presentation must put both items' stored file names into the page.
        For Each name As String In {"Html Slideshow", "CloudCarousel", "HtmlImageStack", "MediaLibrary", "PhotoStack", "SmoothGallery", "TagGroupedGrid", "WidescreenTour2"}
            c.Get(Url("", "&Presentation=" & Uri.EscapeDataString(name)))
            Assert.True(c.Html.Contains("1.harbour.png") AndAlso c.Html.Contains("1.meadow.png"), name)
        Next
        ' TagGroupedGrid's callback lists each item's large picture, then its thumbnail
        Assert.Matches(",[^,\[]*/1\.harbour\.png,[^,]*/thumbs/[^,]*,\]", Callback(c, Url("", "&Presentation=TagGroupedGrid"), "TagGroupedGrid", "ALL|"))
        ' an album logo or a photo link with a quote stays inside its attribute
        SiteClient.Sql("UPDATE Renteren_upg_album SET Logo = 'o''brien.png' WHERE ItemId = @p0", album)
        ' The doubled quote stores a single quote in the link, just as in the logo above.
        SiteClient.Sql("UPDATE Renteren_upg_photo SET Link = 'o''brien.html' WHERE AlbumId = @p0", album)
        c.Get(Url("", "&Presentation=WidescreenTour2"))
        ' Both values come out HTML-encoded as &#39; inside single-quoted attributes.
        Assert.Contains("/tn/o&#39;brien.png'>", c.Html)
        Assert.Contains("link='o&#39;brien.html'", c.Html)
        ' an item whose link names a file that is gone still shows
        SiteClient.Sql("UPDATE Renteren_upg_photo SET Link = 'FileID=999999' WHERE AlbumId = @p0", album)
        ' The link names a file id that does not exist, and the presentation must still render the
        ' item.
        c.Get(Url("", "&Presentation=SmoothGallery"))
        Assert.Contains("1.harbour.png", c.Html)
        SiteClient.Sql("UPDATE Renteren_upg_photo SET Link = '' WHERE AlbumId = @p0", album)
        ' The module's own cache folder, where the presentations in the loop below write their
        ' XML.
        Dim cache As String = SitePath("Portals/0/UltraPhotoGallery/" & ModuleId & "/Cache/")
        For Each name As String In {"MacStyle", "RandomPosition", "SideNav", "ThreeDCarousel", "TiltViewer"}
            c.Get(Url("", "&Presentation=" & name))
            ' Each of these presentations points the page at its cached XML, and the file on disk
            ' must list the items.
            Assert.Contains("/Cache/" & name & ".xml", c.Html)
            Assert.Contains("1.meadow.png", File.ReadAllText(Path.Combine(cache, name & ".xml")))
        Next

        Dim setting As Func(Of String, String) = Function(name) Str("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = @p1", ModuleId, name)
        c.Get(Url("Appearance", "&Presentation=Html%20Slideshow"))
        ' Saving without changes stores the defaults, Image mode and the Default template.
        c.Submit(P("Appearance") & "HtmlslideAppearance$btnSave")
        Assert.Equal("Image Default", setting("Htmlslide_Transition_SlideshowMode") & " " & setting("Htmlslide_Template"))
        ' free text: its template's style and player, slides without images (the image mode's style was shown above)
        c.Get(Url("Appearance", "&Presentation=Html%20Slideshow"))
        ' In free-text mode the save also stores the default transition, fade.
        c.Submit(P("Appearance") & "HtmlslideAppearance$btnSave", New Dictionary(Of String, String) From {{P("Appearance") & "HtmlslideAppearance$rdoSlideshow_Mode", "Freetext"}})
        Assert.Equal("Freetext Default fade", setting("Htmlslide_Transition_SlideshowMode") & " " & setting("Htmlslide_Template") & " " & setting("Htmlslide_Transition_Freetext"))
        c.Get(Url("", "&Presentation=Html%20Slideshow"))
        ' Free text starts the slideshow through startText with the module id.
        Assert.Contains("umgSlide.startText('" & ModuleId & "'", c.Html)
        Assert.Contains("padding: 16px", c.Html)
        Assert.Contains("<div class='title'>harbour</div>", c.Html)
        Assert.DoesNotContain("<img class='image'", c.Html)
        c.Get(Url("Appearance", "&Presentation=TagGroupedGrid"))
        ' The number of images is saved as TGG_NumberOfImages.
        c.Submit(P("Appearance") & "TagGroupedGridAppearance$btnSave", New Dictionary(Of String, String) From {{P("Appearance") & "TagGroupedGridAppearance$cboNumberOfImages", "6"}})
        Assert.Equal("6", setting("TGG_NumberOfImages"))
        c.Get(Url("Appearance", "&Presentation=MediaLibrary"))
        ' The dark theme reaches the page as hs.outlineType.
        c.Submit(P("Appearance") & "MediaLibraryAppearance$btnSave", New Dictionary(Of String, String) From {{P("Appearance") & "MediaLibraryAppearance$rdoTheme", "dark"}})
        c.Get(Url("", "&Presentation=MediaLibrary"))
        Assert.Contains("hs.outlineType = 'dark'", c.Html)
        ' its menu narrows the library to a media type or an album (LibOpen posts the entry's path)
        Assert.Contains("<a title=""/images""", c.Html)
        ' The field is prefixed with UltraPhotoGallery$MediaLibrary because UltraPhotoGallery
        ' loads the display control with its DisplayCtl name as ID.
        c.Submit(Nothing, New Dictionary(Of String, String) From {{P("UltraPhotoGallery$MediaLibrary") & "txtMediaPath", "/images"}})
        Assert.Contains("Libcurrent'><a title=""/images""", c.Html)
        ' grouped by month of the date chosen (a photo with no taken date counts its added date); the default choice opens Photos
        SiteClient.Sql("UPDATE Renteren_upg_photo SET CreatedDate = '2026-10-03', TakenDate = IF(Title = 'harbour', '2025-05-01', NULL)")
        ' Each pair is a grouping choice and the headers expected, newest month first. By taken
        ' date, meadow counts in its added month and harbour in its taken month; by added date,
        ' both share one month.
        For Each choice As String() In {New String() {"takenDate", "October, 2026 1|May, 2025 1"}, New String() {"createdDate", "October, 2026 2"}}
            c.Get(Url("Appearance", "&Presentation=MediaLibrary"))
            c.Submit(P("Appearance") & "MediaLibraryAppearance$btnSave", New Dictionary(Of String, String) From {
                {P("Appearance") & "MediaLibraryAppearance$lstGroupMediaBy", "month"}, {P("Appearance") & "MediaLibraryAppearance$lstGroupDate", choice(0)},
                {P("Appearance") & "MediaLibraryAppearance$lstDefaultChoices", "/images"}})
            c.Get(Url("", "&Presentation=MediaLibrary"))
            Assert.Contains("Libcurrent'><a title=""/images""", c.Html)
            ' Captures each section header's month text and its item count.
            Dim headers = Regex.Matches(c.Html, "'Libsectionheader'>([^<]*)<span class='Libsubhead'>\((\d+) items").Cast(Of Match)()
            Assert.Equal(choice(1), String.Join("|", headers.Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value)))
        Next

        c.Get(Url("Appearance", "&Presentation=CloudCarousel"))
        ' The control path includes "Presentation/" as it stands; the saved rotation shows up in
        ' the carousel's script.
        c.Submit(P("Appearance") & "Presentation/CloudCarouselAppearance$cmdUpdate", New Dictionary(Of String, String) From {{P("Appearance") & "Presentation/CloudCarouselAppearance$autoRotate", "left"}}, False)
        c.Get(Url("", "&Presentation=CloudCarousel"))
        Assert.Contains("autoRotate:'left'", c.Html)
        ' in a personal gallery each user's carousel settings are his own
        SetSetting(ModuleId, "GalleryMode", "1")
        c.Get(Url("Appearance", "&Presentation=CloudCarousel"))
        c.Submit(P("Appearance") & "Presentation/CloudCarouselAppearance$cmdUpdate", New Dictionary(Of String, String) From {{P("Appearance") & "Presentation/CloudCarouselAppearance$autoRotate", "right"}}, False)
        ' The shared value stays "left", and the host's save lands under the key with the suffix
        ' 1.
        Assert.Equal("left right", setting("CC_autoRotate") & " " & setting("CC_autoRotate1"))
        c.Get(Url("", "&Presentation=CloudCarousel"))
        Assert.Contains("autoRotate:'right'", c.Html)
        ' Back to a shared gallery for the rest of the test.
        SetSetting(ModuleId, "GalleryMode", "0")
        ' Deletes the SideNav configuration file, so the save below has to write it anew with its
        ' defaults, such as the white background beside the chosen transition.
        File.Delete(SitePath("Portals/0/UltraPhotoGallery/" & ModuleId & "/SideNavCfg.xml"))
        c.Get(Url("Appearance", "&Presentation=SideNav"))
        c.Submit(P("Appearance") & "Presentation/SideNavAppearance$cmdUpdate", New Dictionary(Of String, String) From {{P("Appearance") & "Presentation/SideNavAppearance$transition", "slide"}}, False)
        Assert.Contains("bgcolor=""ffffff"" transition=""slide""", File.ReadAllText(SitePath("Portals/0/UltraPhotoGallery/" & ModuleId & "/SideNavCfg.xml")))
        c.Get(Url("", "&Presentation=SideNav"))
        Assert.Contains("configuration=/Portals/0/UltraPhotoGallery/" & ModuleId & "/SideNavCfg.xml", c.Html)
        ' an album whose only sub-album the visitor may not view leaves the tour showing the others
        Dim parent As Integer = NewAlbum(c, Unique("Parent"))
        NewAlbum(c, Unique("Private"), New Dictionary(Of String, String) From {{P("AddStdAlbum") & "lstParentAlbums", parent.ToString()}}, "&Presentation=MediaLibrary")
        NewAlbum(c, Unique("Last"))
        ' Only the parent's child is limited to Administrators; every other album is open to All
        ' Users.
        SiteClient.Sql("UPDATE Renteren_upg_album SET ViewRoles = IF(ParentId = @p0, 'Administrators', 'All Users')", parent)
        ' ViewPermission turns the role check on. An anonymous client must still see the other
        ' albums' items in the tour.
        SiteClient.Sql("INSERT INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, 'ViewPermission', 'True')", ModuleId)
        Assert.Contains("1.meadow.png", New SiteClient().Get(Url("", "&Presentation=WidescreenTour2")))
        SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
        ClearItems()
    End Sub

    <Fact>
    Public Sub MediaItems_GetTheirKindsThumbnailAnHtml5PlayerAndAThumbnailOfTheirOwnOnEdit()
        Dim c As SiteClient = Host()
        ClearItems()
        ' Both media kinds are enabled for this test. The Finally block removes the settings and
        ' the items.
        SetSetting(ModuleId, "SupportVideos", "True")
        SetSetting(ModuleId, "SupportAudios", "True")
        Try
            Dim album As Integer = NewAlbum(c, Unique("Media"))
            c.Get(Url("AddFromHTML"))
            ' An HTML video embed is added into the album.
            c.Submit(P("AddFromHTML") & "btnUpload", New Dictionary(Of String, String) From {{P("AddFromHTML") & "txtTitle", "Embed"}, {P("AddFromHTML") & "txtHtmlContent", "<video src=""clip.webm""></video>"}, {P("AddFromHTML") & "cboParentAlbum", album.ToString()}})
            Dim embed As Integer = Int("SELECT ItemId FROM Renteren_upg_photo WHERE Title = 'Embed'")
            ' The file is a hundred zero bytes, and it is still added as an item.
            Dim tune As Integer = NewItem(c, album, "tune.mp3", New Byte(99) {})
            NewItem(c, album, "film.mp4", New Byte(99) {})
            ' A thumbnail's address is built from the album's ServerPath and the item's TnSrc.
            Dim thumbnail As Func(Of Integer, String) = Function(item) "/Portals/0/" & Str("SELECT ServerPath FROM Renteren_upg_album WHERE ItemId = @p0", album).Replace("\", "/") & "/thumbs/" & Str("SELECT TnSrc FROM Renteren_upg_photo WHERE ItemId = @p0", item)
            Dim fetched As New SiteClient()
            For Each item As Integer In {embed, tune}
                fetched.Get(thumbnail(item))
                ' Both generated thumbnails are served to an anonymous client and begin with FF
                ' D8, the JPEG start-of-image marker.
                Assert.Equal("200 FF D8", fetched.Status & " " & fetched.Body(0).ToString("X2") & " " & fetched.Body(1).ToString("X2"))
            Next
            ' The last fetch in the loop was the tune's thumbnail, so these bytes are its
            ' generated one.
            Dim before As Byte() = fetched.Body
            c.Get(Url("EditPhoto", "&PhotoId=" & tune))
            ' Uploading a thumbnail with the save replaces the item's generated thumbnail, and the
            ' save returns to the Manage screen.
            c.PostMultipart(P("EditPhoto") & "btnSave", Nothing, P("EditPhoto") & "fileThumbnail", "own.png", Png(50, 40, Color.Red))
            Assert.Contains("ctl=Manage", c.Url)
            fetched.Get(thumbnail(tune))
            Assert.NotEqual(before, fetched.Body)
            ' the players: HTML5 for every browser
            For Each name As String In {"MediaLibrary", "TagGroupedGrid"}
                c.Get(Url("", "&Presentation=" & name))
                ' Both presentations open the video through hsExpandMedia with its mp4 address and
                ' the trailing true.
                Assert.Matches("hsExpandMedia\(this, ""film"",""Video"",""[^""]*mp4"", -?\d+, -?\d+,true\)", c.Html)
            Next
            ' TagGroupedGrid's large list ("See more") plays an HTML item's own code
            c.Submit(Regex.Match(c.Html, "__doPostBack\(&#39;([^&]*lnkSeeMore)&#39;").Groups(1).Value, Nothing, False)
            Assert.Contains("<video src=""clip.webm""></video>", c.Html)
            ' its players wait for the viewer to start them
            Assert.Contains("mp4' type='video/mp4'", c.Html)
            Assert.Contains("mp3' type='audio/mp3'", c.Html)
            Assert.DoesNotContain("autoplay", c.Html)
            ' each player is closed, so the item's title and description show below it
            Assert.Equal(2, Regex.Matches(c.Html, "controls='controls'></(video|audio)>").Count)
            ' a video of a kind without a flag image of its own is added too (in the room of the embed: the site takes three items)
            SiteClient.Sql("DELETE FROM Renteren_upg_photo WHERE ItemId = @p0", embed)
            ' The removed embed leaves room under the three-item limit for the .mov file.
            NewItem(c, album, "clip.mov", New Byte(99) {})
            Assert.Equal(1, Int("SELECT COUNT(*) FROM Renteren_upg_photo WHERE AlbumId = @p0 AND Title = 'clip'", album))
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub YouTube_AWatchAddressOrAnEmbedAddsTheVideoWithItsDetailsAndAnUnknownIdIsRefused()
        Dim c As SiteClient = Host()
        ClearItems()
        SetSetting(ModuleId, "SupportVideos", "True")
        ' An eleven-character id, the same length as the refused Zz000000000, that includes an
        ' underscore and a hyphen.
        Dim id As String = "Yt" & Unique("") & "_x-"
        Directory.CreateDirectory(SitePath("youtube"))
        ' The title, description and tags lines, plus a thumbnail JPEG, kept under the site's
        ' youtube folder by video id; the assertions below expect the gallery to pick them up.
        File.WriteAllLines(SitePath("youtube/" & id & ".txt"), {"Harbour at dawn", "Boats leave the harbour", "harbour, boats"})
        File.WriteAllBytes(SitePath("youtube/" & id & ".jpg"), Jpeg(Color.Teal, Now))
        Try
            Dim album As Integer = NewAlbum(c, Unique("Yt"))
            Dim fromUrl As Func(Of String, String) = Function(video)
                                                        c.Get(Url("AddFromURL"))
                                                        Return Alert(c.Submit(P("AddFromURL") & "btnUpload", New Dictionary(Of String, String) From {{P("AddFromURL") & "cboParentAlbum", album.ToString()}, {"file", "http://www.youtube.com/watch?v=" & video}}))
                                                    End Function
            Dim fromHtml As Func(Of String, String) = Function(video)
                                                         c.Get(Url("AddFromHTML"))
                                                         Return Alert(c.Submit(P("AddFromHTML") & "btnUpload", New Dictionary(Of String, String) From {{P("AddFromHTML") & "cboParentAlbum", album.ToString()}, {P("AddFromHTML") & "txtHtmlContent", "<iframe src=""http://www.youtube.com/embed/" & video & """></iframe>"}}))
                                                     End Function
            ' A watch address and an iframe embed of the same video each add one item.
            Assert.Equal("1 item(s) added.", fromUrl(id))
            Assert.Equal("1 item(s) added.", fromHtml(id))
            ' After ClearItems only these two items exist, so MIN and MAX pick the two of them.
            For Each item As Integer In {Int("SELECT MIN(ItemId) FROM Renteren_upg_photo"), Int("SELECT MAX(ItemId) FROM Renteren_upg_photo")}
                Assert.Equal("Harbour at dawn|Boats leave the harbour|2|boats,harbour", Str("SELECT CONCAT(Title, '|', Description, '|', MediaType, '|', (SELECT GROUP_CONCAT(t.Tag ORDER BY t.Tag) FROM Renteren_upg_tag t JOIN Renteren_upg_phototag pt ON pt.TagId = t.ItemId WHERE pt.PhotoId = @p0)) FROM Renteren_upg_photo WHERE ItemId = @p0", item))
                ' the embed, on one line: the gallery puts it into a script string
                Assert.Matches("^<iframe [^\n]*www\.youtube\.com/embed/" & id & """[^\n]*</iframe>\z", Str("SELECT HtmlContent FROM Renteren_upg_photo WHERE ItemId = @p0", item))
                Dim fetched As New SiteClient()
                ' TnSrc is fetched as stored, without the album path prefix used in the media
                ' test.
                fetched.Get(Str("SELECT TnSrc FROM Renteren_upg_photo WHERE ItemId = @p0", item))
                ' The thumbnail must match the JPEG byte for byte.
                Assert.Equal(File.ReadAllBytes(SitePath("youtube/" & id & ".jpg")), fetched.Body)
            Next
            Assert.Contains("is not a supported file", fromUrl("Zz000000000"))
            Assert.Equal("Html code not supported", fromHtml("Zz000000000"))
            Assert.Equal(2, Int("SELECT COUNT(*) FROM Renteren_upg_photo"))
        Finally
            File.Delete(SitePath("youtube/" & id & ".txt"))
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
            ClearItems()
        End Try
    End Sub

End Class
