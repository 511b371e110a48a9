Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports DnnSite.Tests
Imports Xunit

''' <summary>Each job of the gallery's side modules, pages, shop, S3 and search, through the running site as a user does it.</summary>
Public Class SideModuleTests

    ''' <summary>
    ''' page(0) is the tab id and page(1) the module id; more is appended as is and must begin with
    ''' "&amp;", e.g. PageUrl({57, 412}, "&amp;PhotoId=9") gives
    ''' "/Default.aspx?tabid=57&amp;PhotoId=9".
    ''' </summary>
    Friend Shared Function PageUrl(page As Integer(), Optional more As String = "") As String
        Return "/Default.aspx?tabid=" & page(0) & more
    End Function

    ''' <summary>
    ''' SettingsUrl({57, 412}) gives "/Default.aspx?tabid=57&amp;mid=412&amp;ctl=ModuleSettings",
    ''' the screen whose btnUpdate the tests post.
    ''' </summary>
    Friend Shared Function SettingsUrl(page As Integer()) As String
        Return "/Default.aspx?tabid=" & page(0) & "&mid=" & page(1) & "&ctl=ModuleSettings"
    End Function

    ''' <summary>
    ''' Reads the arguments as name, value pairs: Fields("a", "1", "b", Nothing) maps a to "1" and b
    ''' to Nothing. A repeated name keeps its last value, and an odd count throws
    ''' IndexOutOfRangeException on the missing value.
    ''' </summary>
    Friend Shared Function Fields(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    ''' <summary>
    ''' Folder of the gallery's standalone pages (Download, IPN, Comment, Feed and others), which
    ''' the tests call directly.
    ''' </summary>
    Friend Const Pages As String = "/DesktopModules/UltraMediaGallery/"

    ''' <summary>A multipart form of one file, as a Flash or an editing service posts it: its content type and body.</summary>
    Private Shared Function Multipart(field As String, fileName As String, content As Byte()) As Tuple(Of String, Byte())
        ' One boundary per call; the same string must appear in the content type and in both
        ' delimiters, which is why all three are built from this one variable.
        Dim boundary As String = "----" & Guid.NewGuid().ToString("N")
        ' ASCII encoding turns any non-ASCII character of the field or file name into "?", so only
        ' plain names pass through unchanged.
        Dim head As Byte() = System.Text.Encoding.ASCII.GetBytes("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & field & """; filename=""" & fileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        ' The body is the head, the raw file bytes, then the closing delimiter ending in "--";
        ' Item1 is the Content-Type value to send with Item2.
        Return Tuple.Create("multipart/form-data; boundary=" & boundary, head.Concat(content).Concat(System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & boundary & "--" & vbCrLf)).ToArray())
    End Function

    ''' <summary>
    ''' Sets one content-list module three ways on the same settings screen and reads the page after
    ''' each save. The order is the core List template over photos, the same template over comments,
    ''' and then a custom template over albums.
    ''' </summary>
    <Fact>
    Public Sub ContentList_ShowsPhotosCommentsAndAlbumsThroughACoreAndACustomTemplate()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim title As String = Unique("Cl")
        Dim album As Integer = NewAlbum(c, title)
        Dim photo As Integer = NewItem(c, album, "listed.png", Png(40, 30, Color.Teal))
        ' UserId -1 with UserFullName 'Ann' is expected to render as Anonymous below, so the
        ' stored name alone does not name the author.
        SiteClient.Sql("INSERT INTO Renteren_upg_comment (PhotoId, UserId, UserFullName, Comment, CreatedDate) VALUES (@p0, -1, 'Ann', 'Well taken', NOW())", photo)
        Dim page As Integer() = SidePage("ContentList")
        Dim s As String = "ctr" & page(1) & "$FreeContentListSettings$"
        Try
            c.Get(SettingsUrl(page))
            ' cboModuleTabId takes "tab|module" of the gallery to list, the reverse of the
            ' "module|tab" the calendar and search settings take.
            c.Submit(s & "btnUpdate", Fields(s & "cboModuleTabId", TabId & "|" & ModuleId, s & "Templates", "rdoCoreTemplates", s & "cboCoreTemplates", "List"))
            c.Get(PageUrl(page))
            ' The thumbnail's name is the uploader's id, a dot and the file name, hence
            ' thumbs/1.listed.png for the host.
            Assert.Matches("<a href=""[^""]*PhotoId=" & photo & """><img src=""[^""]*thumbs/1\.listed\.png""", c.Html)

            c.Get(SettingsUrl(page))
            ' The content type is posted by itself before btnUpdate, as is the template choice
            ' below, so each choice reaches the server before the save.
            c.Submit(s & "cboContentType", Fields(s & "cboContentType", "Comments"), False)
            c.Submit(s & "btnUpdate")
            c.Get(PageUrl(page))
            Assert.Contains("<span class=""UMGAuthor"">Anonymous</span>", c.Html)
            Assert.Contains("<span class=""UMGComment"">Well taken</span>", c.Html)

            c.Get(SettingsUrl(page))
            c.Submit(s & "cboContentType", Fields(s & "cboContentType", "Albums"), False)
            c.Submit(s & "rdoCustomTemplates", Fields(s & "Templates", "rdoCustomTemplates"), False)
            c.Submit(s & "btnUpdate", Fields(s & "txtHtmlHeader", "<ul class=""mine"">", s & "txtHtmlBody", "<li>[TITLE] #[ALBUMID]</li>", s & "txtHtmlSeparator", "", s & "txtHtmlFooter", "</ul>"))
            c.Get(PageUrl(page))
            ' The header appears once, and the pattern lets other albums' items come first before
            ' this album's "title #id" item.
            Assert.Matches("<ul class=""mine"">(<li>[^<]*</li>)*<li>" & title & " #" & album & "</li>", c.Html)
            c.Get(SettingsUrl(page))
            ' Only the body template changes on this save, and [OWNERID] is expected to give the
            ' album's Owner column.
            c.Submit(s & "btnUpdate", Fields(s & "txtHtmlBody", "[OWNERID]:[TITLE]|"))
            c.Get(PageUrl(page))
            Assert.Contains(Int("SELECT Owner FROM Renteren_upg_album WHERE ItemId = @p0", album) & ":" & title & "|", c.Html)
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub Map_AMarkSavesAPositionThatTheNextLoadGivesAndItsSizeIsSaved()
        Dim c As SiteClient = Host()
        ClearItems()
        ' The JPEG carries GPS -33.5, -70.75, which the first load returns with ten decimals,
        ' followed by the image path under /Portals/0/.
        Dim photo As Integer = NewItem(c, NewAlbum(c, Unique("Mp")), "geo.jpg", Jpeg(Color.Olive, #5/17/2024 10:20:00 AM#, -33.5, -70.75))
        Dim page As Integer() = SidePage("Map")
        Dim address As String = PageUrl(page, "&PhotoId=" & photo)
        Try
            Assert.StartsWith("-33.5000000000|-70.7500000000|/Portals/0/", Callback(c, address, "Map", "load|" & photo))
            ' A mark overwrites the position, so the next load starts 10.5000000000|-20.2500000000
            ' instead of the EXIF values.
            Callback(c, address, "Map", "mark|" & photo & "|10.5|-20.25")
            Assert.StartsWith("10.5000000000|-20.2500000000|", Callback(c, address, "Map", "load|" & photo))

            Dim s As String = "ctr" & page(1) & "$MapSettings$"
            c.Get(SettingsUrl(page))
            ' The saved width and height reappear as the map's inline size on the photo page.
            c.Submit(s & "btnUpdate", Fields(s & "cboWidth", "500", s & "cboHeight", "200"))
            c.Get(address)
            Assert.Contains("width:500px;height:200px", c.Html)
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub PhotoCalendar_ShowsTheMonthByCreatedDateAndTheLinkedGallerysWeeksByTakenDate()
        Dim c As SiteClient = Host()
        ClearItems()
        ' month is the first of the month two back; AddDays(16) is its 17th, the day both photos
        ' were taken, at 9:00 and 18:00.
        Dim month As Date = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(-2)
        Dim album As Integer = NewAlbum(c, Unique("Ca"))
        NewItem(c, album, "a.jpg", Jpeg(Color.Red, month.AddDays(16).AddHours(9)))
        NewItem(c, album, "b.jpg", Jpeg(Color.Blue, month.AddDays(16).AddHours(18)))
        Dim page As Integer() = SidePage("PhotoCalendar")
        Dim s As String = "ctr" & page(1) & "$PhotoCalendarSettings$"
        Try
            c.Get(SettingsUrl(page))
            ' With "0|0" no gallery is linked: the calendar shows the current month by created
            ' date, and today's link searches with crossModule=true, since all uploads were made
            ' today.
            c.Submit(s & "btnUpdate", Fields(s & "cboModules", "0|0"))
            c.Get(PageUrl(page))
            Assert.Contains(Date.Now.ToString("MMMM yyyy"), c.Html)
            Assert.Contains("ctl=search&createdDate=" & Date.Now.ToString("yyyyMMdd") & "&crossModule=true' class='DayLink'>" & Date.Now.Day & "</a><br /><img src='", c.Html)

            c.Get(SettingsUrl(page))
            ' Linked to the gallery as "module|tab", fixed to that month, grouped by taken date
            ' and with week rows, so the day links now search this gallery by takenDate.
            c.Submit(s & "btnUpdate", Fields(s & "cboModules", ModuleId & "|" & TabId, s & "cboMonths", month.ToString("yyyyMM"), s & "chkGroupbyTakendate", "on", s & "chkWeekCalendar", "on"))
            c.Get(PageUrl(page))
            Assert.Contains(month.ToString("MMMM yyyy"), c.Html)
            Dim day As String = "tabid=" & TabId & "&mid=" & ModuleId & "&ctl=search&takenDate=" & month.AddDays(16).ToString("yyyyMMdd")
            Assert.Contains(day & "' class='DayLink'>17</a>", c.Html)
            ' The week header links a seven-day search and counts both photos of the 17th.
            Assert.Matches("class='WeekHeader'><font class=Normal><a href='[^']*&ctl=search&takenDate=\d{8}&duration=7'>Week \d+</a><br />2 photo\(s\)", c.Html)
            c.Get("/Default.aspx?" & day)
            ' Following the day link runs the gallery's search, which finds exactly the two
            ' photos.
            Assert.Contains("2 photo(s) found.", c.Html)
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub Rate_AboutThisPhotoShowsItsExifAndARatingChangesTheAverage()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim photo As Integer = NewItem(c, NewAlbum(c, Unique("Ra")), "cam.jpg", Jpeg(Color.Red, #5/17/2024 10:20:30 AM#))
        Dim address As String = PageUrl(SidePage("Rate"), "&PhotoId=" & photo)
        ' The load answer begins with the rating figure and then the About panel, whose heading is
        ' the file name without extension and whose EXIF lines come from the test JPEG.
        Dim panel As String = Callback(c, address, "Rate", "load|" & photo)
        Assert.StartsWith("0.000000<div class=""UMGAbout""><h3>cam</h3>", panel)
        Assert.Contains("Taken: 5/17/2024 10:20:30 AM<br />Camera: TestMake TestModel", panel)
        ' The figures fit the average to five places followed by the number of ratings: 0.00000
        ' and 0, then 4.00000 and 1; the member's 2 then makes (4 + 2) / 2 = 3.00000 and 2.
        Assert.StartsWith("4.000001", Callback(c, address, "Rate", "post|" & photo & "|4"))
        Dim member As SiteClient = New SiteClient().Login("user", "user")
        Assert.Equal("3.000002", Callback(member, address, "Rate", "post|" & photo & "|2"))
        ' A second rating by the same user is refused; the figure stays 3.000002, with the message
        ' appended.
        Assert.Equal("3.000002You have rated this photo already.", Callback(member, address, "Rate", "post|" & photo & "|5"))
        ClearItems()
    End Sub

    <Fact>
    Public Sub Comments_ArePostedPagedAndDeletedAndTheAuthorOfThePhotoIsMailed()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim photo As Integer = NewItem(c, NewAlbum(c, Unique("Co")), "talk.png", Png(20, 20, Color.Red))
        Dim page As Integer() = SidePage("Comments")
        Dim address As String = PageUrl(page, "&PhotoId=" & photo)
        Try
            ' With one comment per page the two comments fall on pages 0 and 1.
            SetSetting(page(1), "CommentPageSize", "1")
            Dim before As String() = MailFiles()
            ' The name and email fields are empty for the signed-in member; the anonymous post on
            ' the next line supplies Ann and her address, which her database row keeps.
            Callback(New SiteClient().Login("user", "user"), address, "Response", "post|" & photo & "|First!||")
            Callback(New SiteClient(), address, "Response", "post|" & photo & "|Second|Ann|ann@example.com")
            Assert.Equal("Second|ann@example.com", Str("SELECT CONCAT(Comment, '|', Email) FROM Renteren_upg_comment WHERE PhotoId = @p0 AND UserFullName = 'Ann'", photo))
            ' Each post mails the photo's uploader, here the host account, so the two posts give
            ' exactly two such mails.
            Dim mails As List(Of String) = NewMails(before).Where(Function(m) m.Contains("Subject: New comment on ""talk""")).ToList()
            Assert.Equal(2, mails.Count)
            Assert.All(mails, Sub(m) Assert.Contains("To: host@localhost", m))

            ' Page 0 holds the newer comment, so Second shows and First! waits on page 1.
            Dim first As String = Callback(c, address, "Response", "load|" & photo & "|0")
            Assert.Contains("Second", first)
            Assert.DoesNotContain("First!", first)
            Assert.Contains("1 to 1 of 2 comments", first)
            Assert.Contains("First!", Callback(c, address, "Response", "load|" & photo & "|1"))
            ' a comment whose author's account is gone still loads in a template that names the author's user name
            Dim template As String = SitePath("DesktopModules/UltraMediaGallery/Texts/Comment.Normal.txt")
            Dim shipped As String = File.ReadAllText(template)
            ' The inner Try puts the shipped template back even when the assertion fails, because
            ' every later test reads the same file.
            File.WriteAllText(template, shipped.Replace("[AUTHOR]", "[AUTHOR_USERNAME]"))
            SiteClient.Sql("UPDATE Renteren_upg_comment SET UserId = 999 WHERE PhotoId = @p0 AND Comment = 'First!'", photo)
            Try
                Assert.Contains("First!", Callback(New SiteClient(), address, "Response", "load|" & photo & "|1"))
            Finally
                File.WriteAllText(template, shipped)
            End Try
            ' a comment on a photo whose uploader's account is gone is posted without an error
            SiteClient.Sql("UPDATE Renteren_upg_photo SET CreatedByUser = 999 WHERE ItemId = @p0", photo)
            ' The empty answer means no error text. Third is deleted straight after, so the counts
            ' below see only the first two comments.
            Assert.Equal("", Callback(New SiteClient().Login("user", "user"), address, "Response", "post|" & photo & "|Third||"))
            SiteClient.Sql("DELETE FROM Renteren_upg_comment WHERE Comment = 'Third'")
            ' only an editor deletes a comment
            Callback(New SiteClient().Login("user", "user"), address, "Response", "delete|" & Int("SELECT ItemId FROM Renteren_upg_comment WHERE Comment = 'Second'"))
            Assert.Equal(2, Int("SELECT COUNT(*) FROM Renteren_upg_comment WHERE PhotoId = @p0", photo))
            Callback(c, address, "Response", "delete|" & Int("SELECT ItemId FROM Renteren_upg_comment WHERE Comment = 'Second'"))
            Assert.Equal("First!", Str("SELECT GROUP_CONCAT(Comment) FROM Renteren_upg_comment WHERE PhotoId = @p0", photo))
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub TagCloud_WeighsTheTagsByUseAndATagLinkShowsItsPhotos()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Tc"))
        ' Uses per tag: sun 3, sea 2, sky 1, hill 1.
        Dim tags As String() = {"sun, sea, sky", "sun, sea", "sun, hill"}
        For i As Integer = 0 To 2
            Dim photo As Integer = NewItem(c, album, "t" & i & ".png", Png(20, 20, Color.Gold))
            ' The Manage callback saves title t<i>, an empty description and the comma-separated
            ' tag list for each photo.
            Callback(c, Url("Manage", "&AlbumId=" & album), "Manage", "save|" & photo & "|t" & i & "||" & tags(i))
        Next
        Dim page As Integer() = SidePage("TagCloud")
        Dim s As String = "ctr" & page(1) & "$TagListSetting$"
        Try
            c.Get(SettingsUrl(page))
            ' The cloud follows the linked gallery and sorts by use; with cboMaxResults 0, all
            ' four tags are still expected to appear.
            c.Submit(s & "btnUpdate", Fields(s & "cboModuleTabId", TabId & "|" & ModuleId, s & "Sorting", "rdoArticles", s & "cboMaxResults", "0"))
            c.Get(PageUrl(page))
            Dim level As Func(Of String, String) = Function(tag) Regex.Match(c.Html, "class='TagCloudLevel(\d)'>" & tag & "<").Groups(1).Value
            ' The more a tag is used, the lower its level: sun (3) is 2, sea (2) is 3, and sky and
            ' hill (1 each) are 4.
            Assert.Equal("2 3 4 4", String.Join(" ", level("sun"), level("sea"), level("sky"), level("hill")))
            ' The link's href is HTML-encoded in the page, so it is decoded before being fetched.
            c.Get(HttpUtility.HtmlDecode(Regex.Match(c.Html, "<a href='([^']*)'><font class='TagCloudLevel\d'>sun<").Groups(1).Value))
            Assert.Contains("3 photo(s) found.", c.Html)
            Assert.Contains(">t0</a>", c.Html)
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
            ClearItems()
        End Try
    End Sub

    ''' <summary>The gallery sells its items' downloads (price, PayPal receiver, currency, order mail in its settings).</summary>
    Friend Shared Sub SellDownloads(c As SiteClient)
        Dim s As String = P("ModuleSettings")
        c.Get(Url("ModuleSettings"))
        c.Submit(s & "btnUpdate", Fields(s & "txtPrice", "2.50", s & "txtProcesserId", "seller@example.com", s & "cboCurrency", "USD", s & "txtOrderNotification", "seller@example.com",
            s & "chkShowLinkedDownload", "on", s & "chkSupportVideos", Nothing, s & "chkSupportAudios", Nothing, s & "chkSupportFlashs", Nothing))
    End Sub

    ''' <summary>Attaches a download file to an item through its edit screen.</summary>
    Friend Shared Sub Attach(c As SiteClient, photo As Integer, content As Byte())
        ' Three steps in order: open the edit screen, post lnkAttach to reach the attach form,
        ' then send the file as a multipart post whose __EVENTTARGET names lnkUpload.
        c.Get(Url("EditPhoto", "&PhotoId=" & photo))
        c.Submit(P("EditPhoto") & "lnkAttach", Nothing, False)
        ' The stored name original<photo id>.bin is what SafeDownload later shows.
        c.PostMultipart(Nothing, Fields("__EVENTTARGET", P("EditPhoto") & "lnkUpload"), P("EditPhoto") & "fileDownload", "original" & photo & ".bin", content)
    End Sub

    Friend Shared Function PostIpn(fields As String) As String
        ' Posts from a new client with no login and returns the page text, which the tests read as
        ' OK or UNVERIFIED.
        Return New SiteClient().Post(Pages & "IPN.aspx?alias=127.0.0.1", "application/x-www-form-urlencoded", System.Text.Encoding.ASCII.GetBytes(fields))
    End Function

    <Fact>
    Public Sub ShoppingCart_TwoInOneOutTheOrderIsPaidThroughTheIpnAndItsDownloadIsListedAndStreamed()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Sh"))
        Dim a As Integer = NewItem(c, album, "a.png", Png(20, 20, Color.Red)), b As Integer = NewItem(c, album, "b.png", Png(20, 20, Color.Blue))
        Dim cart As Integer() = SidePage("ShoppingCart"), bought As Integer() = SidePage("PurchasedItems")
        Dim verified As String = SitePath("paypal/verified.txt")
        Try
            SellDownloads(c)
            Attach(c, a, New Byte() {1, 2, 3})
            Attach(c, b, New Byte() {4, 5, 6, 7})
            Dim member As SiteClient = New SiteClient().Login("user", "user")
            Callback(member, PageUrl(cart), "ShoppingCart", "add|" & a & "|tnA")
            ' The add answer already lists the cart, so b's markup can be checked on the second
            ' add.
            Assert.Contains(">b</span>", Callback(member, PageUrl(cart), "ShoppingCart", "add|" & b & "|tnB"))
            Dim left As String = Callback(member, PageUrl(cart), "ShoppingCart", "remove|" & a)
            Assert.DoesNotContain(">a</span>", left)
            ' After a is removed, one item at 2.50 is left, hence the total of $2.50.
            Assert.Contains("Total: $2.50", left)

            member.Get(PageUrl(cart, "&ctl=ConfirmOrder&mid=" & cart(1)))
            ' The terms box must be ticked. Confirming creates the invoice and redirects to the
            ' site's paypal/webscr.ashx page, which shows the seller as business and 2.50 as
            ' amount.
            member.Submit("ctr" & cart(1) & "$ShoppingCartConfirm$cmdConfirm", Fields("ctr" & cart(1) & "$ShoppingCartConfirm$chkAgreeToTerms", "on"))
            Assert.Contains("/paypal/webscr.ashx?cmd=_xclick&business=seller%40example.com", member.Url)
            Assert.Contains("<td id=""amount"">2.50</td>", member.Html)
            ' The member is user 3, so her newest invoice is the one just made.
            Dim invoice As Integer = Int("SELECT MAX(ItemId) FROM Renteren_upg_invoice WHERE UserId = 3")

            Dim transaction As String = Unique("T")
            Dim notification As String = "invoice=" & invoice & "&mc_gross=2.50&mc_currency=USD&receiver_email=seller%40example.com&payment_status=Completed&txn_id=" & transaction
            ' The same notification is sent twice. With the txn_id unlisted it gets UNVERIFIED and
            ' the invoice stays open. Once the id is written, it gets OK, the invoice is finished,
            ' user 3's cart is emptied, and mails go to buyer and seller.
            Assert.Equal("UNVERIFIED", PostIpn(notification))
            Assert.Equal(0, Int("SELECT Finished FROM Renteren_upg_invoice WHERE ItemId = @p0", invoice))
            File.WriteAllText(verified, transaction & vbLf)
            Dim before As String() = MailFiles()
            Assert.Equal("OK", PostIpn(notification))
            Assert.Equal(1, Int("SELECT Finished FROM Renteren_upg_invoice WHERE ItemId = @p0", invoice))
            Assert.Equal(0, Int("SELECT COUNT(*) FROM Renteren_upg_cartitem WHERE UserId = 3"))
            Dim mails As List(Of String) = NewMails(before)
            Assert.Contains(mails, Function(m) m.Contains("To: user@localhost") AndAlso m.Contains("Subject: Your order " & invoice & " at My Website is paid"))
            Assert.Contains(mails, Function(m) m.Contains("To: seller@example.com") AndAlso m.Contains("Subject: Order " & invoice & " paid"))

            Dim s As String = "ctr" & bought(1) & "$PurchasedItemsSettings$"
            c.Get(SettingsUrl(bought))
            c.Submit(s & "btnUpdate", Fields(s & "txtInvoicePrefix", "INV"))
            member.Get(PageUrl(bought))
            ' "INV0+" shows the invoice number follows the prefix with at least one leading zero.
            Assert.Matches("<td>INV0+" & invoice & "</td><td><span class=""CartItem_ItemHeader"">b</span>", member.Html)
            ' Follows the page's own download link for b, HTML-decoded, and gets b's four attached
            ' bytes.
            member.Get(HttpUtility.HtmlDecode(Regex.Match(member.Html, "href='([^']*Download\.aspx\?DownloadId=" & b & ")'").Groups(1).Value))
            Assert.Equal(New Byte() {4, 5, 6, 7}, member.Body)

            s = "ctr" & cart(1) & "$ShoppingCartSettings$"
            c.Get(SettingsUrl(cart))
            ' [PORTALNAME] in the sales agreement is expected to read My Website on the confirm
            ' screen.
            c.Submit(s & "btnUpdate", Fields(s & "txtSalesAgreement", "<p>Photos of [PORTALNAME] for private use.</p>"))
            member.Get(PageUrl(cart, "&ctl=ConfirmOrder&mid=" & cart(1)))
            Assert.Contains("<p>Photos of My Website for private use.</p>", member.Html)
        Finally
            File.Delete(verified)
            ' All three modules' settings are removed, along with every user's cart rows.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID IN (@p0, @p1, @p2)", ModuleId, cart(1), bought(1))
            SiteClient.Sql("DELETE FROM Renteren_upg_cartitem")
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub CommentPage_LoadsTheCommentsAndTakesARatingAndAComment()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim photo As Integer = NewItem(c, NewAlbum(c, Unique("Cp")), "flash.png", Png(20, 20, Color.Red))
        Dim member As SiteClient = New SiteClient().Login("user", "user")
        ' Comment.aspx takes the rating and comment in the query string and answers with a single
        ' word; an empty comment gives Failure.
        Assert.Equal("Success", member.Get(Pages & "Comment.aspx?PhotoId=" & photo & "&Command=post&Rating=4&Comment=From%20the%20player"))
        Assert.Equal("Failure", member.Get(Pages & "Comment.aspx?PhotoId=" & photo & "&Command=post&Comment="))
        Dim xml As String = member.Get(Pages & "Comment.aspx?PhotoId=" & photo & "&Command=load")
        ' The load XML holds the member's one review; the average 4 may carry trailing zeros, and
        ' the poster's address is from 127.0.0.x.
        Assert.Matches("<photo averagerating=""4[.0]*"" totalcomments=""1"" totalratings=""1""><review itemid=""\d+"" user=""Test User"" [^>]*Comment=""From the player"" />", xml)
        Assert.Contains(" ip=""127.0.0.*"" ", xml)
        ClearItems()
    End Sub

    <Fact>
    Public Sub DownloadPages_StreamAFreeItemsFileWhichSafeDownloadDescribesAndSaveSendsAGalleryFile()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Dl"))
        Dim photo As Integer = NewItem(c, album, "free.png", Png(20, 20, Color.Green))
        Try
            ' Only ShowLinkedDownload is set, with no price and no ViewPermission, so an anonymous
            ' visitor gets the file, unlike in the rule test's first half.
            SetSetting(ModuleId, "ShowLinkedDownload", "True")
            Attach(c, photo, New Byte() {9, 8, 7})
            Dim visitor As New SiteClient()
            visitor.Get(Pages & "Download.aspx?DownloadId=" & photo)
            Assert.Equal(New Byte() {9, 8, 7}, visitor.Body)
            visitor.Get(Pages & "SafeDownload.aspx?DownloadId=" & photo & "&Alias=127.0.0.1")
            ' SafeDownload shows the stored file name and links back to Download.aspx, with the
            ' alias first.
            Assert.Contains(">original" & photo & ".bin</span>", visitor.Html)
            Assert.Contains("href=""Download.aspx?alias=127.0.0.1&amp;DownloadId=" & photo & """", visitor.Html)
            ' Save.aspx takes the file's path under /Portals/0/, built from the album's ServerPath
            ' with backslashes turned into slashes, and returns the gallery file's exact bytes.
            visitor.Get(Pages & "Save.aspx?Src=/Portals/0/" & Str("SELECT ServerPath FROM Renteren_upg_album WHERE ItemId = @p0", album).Replace("\", "/") & "/1.free.png")
            Assert.Equal(File.ReadAllBytes(Path.Combine(AlbumFolder(album), "1.free.png")), visitor.Body)
            ' A path outside the gallery's files gets a 404 instead of the file.
            visitor.Get(Pages & "Save.aspx?Src=/web.config")
            Assert.Equal(404, visitor.Status)
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub EmailAFriendAndShare_MailTheLinkOfAPhotoAndRefuseAnEmptyAddress()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Em"))
        Dim photo As Integer = NewItem(c, album, "mailed.png", Png(20, 20, Color.Red))
        Dim before As String() = MailFiles()
        ' The empty address is refused before any mail, so only the two successful sends below
        ' count in NewMails.
        Assert.Equal("Please give a valid e-mail address.", c.Get(Pages & "EmailAFriend.aspx?PhotoId=" & photo & "&ToEmailAddress="))
        Assert.Equal("Your message is sent.", c.Get(Pages & "EmailAFriend.aspx?PhotoId=" & photo & "&ToEmailAddress=friend@example.com&YourPersonalNote=Look&alias=127.0.0.1"))
        c.Get(Pages & "Share.aspx?AlbumId=" & album & "&PhotoId=" & photo & "&GalleryUrl=http://127.0.0.1/Default.aspx")
        ' Share.aspx is loaded afresh before each send, so each Submit posts a freshly loaded
        ' form.
        c.Submit("cmdSend", Fields("txtEmailTo", ""))
        Assert.Contains("The message could not be sent.", c.Html)
        c.Get(Pages & "Share.aspx?AlbumId=" & album & "&PhotoId=" & photo & "&GalleryUrl=http://127.0.0.1/Default.aspx")
        c.Submit("cmdSend", Fields("txtEmailTo", "pal@example.com", "txtYourName", "Tess"))
        Assert.Contains("Your message is sent.", c.Html)
        Dim mails As List(Of String) = NewMails(before)
        Assert.Equal(2, mails.Count)
        ' The friend mail names the sender's display name and address; the share mail uses the
        ' name typed into txtYourName.
        Assert.Contains(mails, Function(m) m.Contains("To: friend@example.com") AndAlso m.Contains("Subject: Host Account(host@localhost) sends you a photo: mailed"))
        Assert.Contains(mails, Function(m) m.Contains("To: pal@example.com") AndAlso m.Contains("Subject: Tess shares mailed with you"))
        ClearItems()
    End Sub

    <Fact>
    Public Sub Exif_ShowsThePhotosInformationAndItsExif()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Ex"))
        Dim photo As Integer = NewItem(c, album, "shot.jpg", Jpeg(Color.Red, #5/17/2024 10:20:30 AM#))
        c.Get(Pages & "Exif.aspx?Id=" & photo & "&Src=/Portals/0/" & Str("SELECT ServerPath FROM Renteren_upg_album WHERE ItemId = @p0", album).Replace("\", "/") & "/1.shot.jpg")
        Assert.Contains("id=""lblTitle"">shot</span>", c.Html)
        Assert.Contains("id=""lblExifMake"">TestMake</span>", c.Html)
        ' The raw EXIF date keeps the EXIF standard's colon-separated form, unlike the formatted
        ' date of the Rate panel.
        Assert.Contains("id=""lblExifDateTimeOriginal"">2024:05:17 10:20:30</span>", c.Html)
        ClearItems()
    End Sub

    <Fact>
    Public Sub Feed_GivesTheGallerysLatestItemsAsRssWithMediaEntries()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim photo As Integer = NewItem(c, NewAlbum(c, Unique("Fd")), "fed.png", Png(20, 20, Color.Red))
        Dim xml As New Xml.XmlDocument()
        ' The feed text starts with a byte-order-mark character, which is trimmed so LoadXml
        ' begins at the markup.
        xml.LoadXml(New SiteClient().Get(Pages & "Feed.aspx?PortalId=0&TabId=" & TabId & "&ModuleId=" & ModuleId).TrimStart(ChrW(&HFEFF)))
        Dim ns As New Xml.XmlNamespaceManager(xml.NameTable)
        ' The Media RSS namespace must be registered for the media: prefix used in the XPath
        ' queries below.
        ns.AddNamespace("media", "http://search.yahoo.com/mrss")
        ' The item is found by its guid, the photo id; its content URL ends in the file and its
        ' thumbnail in the thumbs copy.
        Dim item As Xml.XmlNode = xml.SelectSingleNode("/rss/channel/item[guid='" & photo & "']")
        Assert.Equal("fed", item.SelectSingleNode("title").InnerText)
        Assert.EndsWith("/1.fed.png", item.SelectSingleNode("media:content/@url", ns).Value)
        Assert.EndsWith("/thumbs/1.fed.png", item.SelectSingleNode("media:thumbnail/@url", ns).Value)
        ClearItems()
    End Sub

    <Fact>
    Public Sub FlashUpload_ListsTheUsersAlbumsAndTakesAPostedFile()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim title As String = Unique("Fu")
        Dim album As Integer = NewAlbum(c, title)
        c.Get(Url(""))
        ' After the gallery page has been opened, loadalbums lists the host's albums by name and
        ' item id.
        Assert.Contains("<album name=""" & title & """ itemid=""" & album & """ />", c.Get(Pages & "Flash/FlashUploadPage.aspx?action=loadalbums&ModuleId=" & ModuleId))
        Dim form As Tuple(Of String, Byte()) = Multipart("Filedata", "flashed.png", Png(20, 20, Color.Red))
        ' The post comes from a new client with no login; the user is given only by userId=1 and
        ' the album by AlbumId, and the photo's title is the file name without extension.
        Dim answer As String = New SiteClient().Post(Pages & "Flash/FlashUploadPage.aspx?ModuleId=" & ModuleId & "&portalId=0&userId=1&AlbumId=" & album, form.Item1, form.Item2)
        Assert.Contains("result=""uploaded""", answer)
        Assert.Equal("flashed", Str("SELECT Title FROM Renteren_upg_photo WHERE AlbumId = @p0", album))
        ClearItems()
    End Sub

    <Fact>
    Public Sub FlashEdit_ChangesATitleOnlyForAUserWithTheApprovalRight()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Fe"))
        Dim photo As Integer = NewItem(c, album, "old.png", Png(20, 20, Color.Red))
        Dim member As SiteClient = New SiteClient().Login("user", "user")
        Assert.Contains("allowEdit=""False""", member.Get(Pages & "FlashEdit.aspx?action=isEditable&AlbumId=" & album))
        ' The member's edit is sent first; the row ends with the host's New title and Line.
        member.Get(Pages & "FlashEdit.aspx?action=edit&PhotoId=" & photo & "&title=Taken&description=x")
        Assert.Contains("allowEdit=""True""", c.Get(Pages & "FlashEdit.aspx?action=isEditable&AlbumId=" & album))
        c.Get(Pages & "FlashEdit.aspx?action=edit&PhotoId=" & photo & "&title=New%20title&description=Line")
        Assert.Equal("New title|Line", Str("SELECT CONCAT(Title, '|', Description) FROM Renteren_upg_photo WHERE ItemId = @p0", photo))
        ClearItems()
    End Sub

    <Fact>
    Public Sub JUpload_AddsAFileSentInChunksByTheApplet()
        Dim c As SiteClient = Host()
        ClearItems()
        ' without an album the screen has one made quickly and comes back
        SiteClient.Sql("DELETE FROM Renteren_upg_album WHERE ModuleId = @p0", ModuleId)
        c.Get(Url("CopyAndPaste"))
        c.Submit(P("QuickCreateAlbum") & "btnQuicklyCreate")
        Assert.Contains("ctl=CopyAndPaste", c.Url)
        Dim album As Integer = Int("SELECT MAX(ItemId) FROM Renteren_upg_album WHERE ModuleId = @p0", ModuleId)
        ' The applet's post address comes from the page's postURL field, HTML-decoded, with the
        ' album id appended.
        Dim target As String = HttpUtility.HtmlDecode(Regex.Match(c.Html, "name=""postURL"" value=""([^""]*)""").Groups(1).Value) & album
        Dim name As String = "pasted_picture_from_the_clipboard_0001.png"
        ' Each header field is padded with NUL characters to the given length, encoded as UTF-8,
        ' then base64, and sent as ASCII; the two fields use lengths 261 and 42.
        Dim header As Func(Of String, Integer, Byte()) = Function(value, size) System.Text.Encoding.ASCII.GetBytes(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(value.PadRight(size, ChrW(0)))))
        Dim fields As Byte() = header("clipboard.png", 261).Concat(header(name, 42)).ToArray()
        Dim image As Byte() = Png(30, 20, Color.Purple)
        ' The image goes in two chunks, its first 100 bytes and then the rest, each base64-encoded
        ' after the same header fields, and each is answered OK.
        For Each part As Byte() In {image.Take(100).ToArray(), image.Skip(100).ToArray()}
            Assert.Equal("OK", c.Post(target, "application/octet-stream", fields.Concat(System.Text.Encoding.ASCII.GetBytes(Convert.ToBase64String(part))).ToArray()))
        Next
        ' Four zero bytes follow the fields in a last post. Only after it is the photo checked:
        ' titled from the first field (clipboard), and stored under the second name with the 1.
        ' prefix, byte for byte.
        c.Post(target, "application/octet-stream", fields.Concat(New Byte() {0, 0, 0, 0}).ToArray())
        Assert.Equal("clipboard| ", Str("SELECT CONCAT(Title, '|', Description) FROM Renteren_upg_photo WHERE AlbumId = @p0", album))
        Assert.Equal(image, File.ReadAllBytes(Path.Combine(AlbumFolder(album), "1." & name)))
        ' Builds a one-chunk upload of the whole image under a given file name, for the refusal
        ' checks below.
        Dim chunk As Func(Of String, Byte()) = Function(fileName) header("x.png", 261).Concat(header(fileName, 42)).Concat(System.Text.Encoding.ASCII.GetBytes(Convert.ToBase64String(image))).ToArray()
        ' an upload identity made with a key that is not the site's own is refused
        Assert.NotEqual("OK", c.Post(Regex.Replace(target, "Session=[^&]*", "Session=" & Encrypted("1", System.Text.Encoding.ASCII.GetBytes("SIMPLEKE"))), "application/octet-stream", chunk("pasted_picture_from_the_clipboard_0002.png")))
        Assert.False(File.Exists(Path.Combine(AlbumFolder(album), "1.pasted_picture_from_the_clipboard_0002.png")))
        ' a member may not upload into an album that is not open to them
        Dim memberId As Integer = Int("SELECT UserID FROM Users WHERE Username = 'user'")
        ' This identity is encrypted with the site's own key, so only the album's rights keep out
        ' the file, whose name would carry the member's id as prefix.
        c.Post(Regex.Replace(target, "Session=[^&]*", "Session=" & Encrypted(memberId.ToString())), "application/octet-stream", chunk("pasted_picture_from_the_clipboard_0003.png"))
        Assert.False(File.Exists(Path.Combine(AlbumFolder(album), memberId & ".pasted_picture_from_the_clipboard_0003.png")))
        ' nor may a file that is no media item of the gallery be stored
        c.Post(target, "application/octet-stream", chunk("pasted_picture_from_the_clipboard_004.aspx"))
        Assert.False(File.Exists(Path.Combine(AlbumFolder(album), "1.pasted_picture_from_the_clipboard_004.aspx")))
        ClearItems()
    End Sub

    <Fact>
    Public Sub Snipshot_ReplacesThePhotosFileWithTheEditedOne()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Sn"))
        Dim photo As Integer = NewItem(c, album, "edit.png", Png(20, 20, Color.Red))
        Dim edited As Byte() = Png(20, 20, Color.Blue)
        Dim form As Tuple(Of String, Byte()) = Multipart("photo", "photo.png", edited)
        ' The photo id travels encrypted and the post comes from a client with no login; the
        ' edited PNG must land under the photo's existing name.
        Call New SiteClient().Post(Pages & "Snipshot.aspx?PortalId=0&PhotoId=" & Encrypted(photo.ToString()), form.Item1, form.Item2)
        Assert.Equal(edited, File.ReadAllBytes(Path.Combine(AlbumFolder(album), "1.edit.png")))
        ClearItems()
    End Sub

    <Fact>
    Public Sub Popup_ShowsTheGallerysMainView()
        Dim c As SiteClient = Host()
        ClearItems()
        NewItem(c, NewAlbum(c, Unique("Po")), "popped.png", Png(20, 20, Color.Red))
        ' Anonymous request: Title becomes the page title, and the slide element's id carries the
        ' module id.
        Dim html As String = New SiteClient().Get(Pages & "Popup.aspx?TabId=" & TabId & "&ModuleId=" & ModuleId & "&Title=Slides")
        Assert.Matches("<title>\s*Slides\s*</title>", html)
        Assert.Contains("id=""UMGSlide" & ModuleId & """", html)
        Assert.Contains("1.popped.png", html)
        ClearItems()
    End Sub

    <Fact>
    Public Sub AmazonS3_TheWizardChecksTheKeysAddsABucketAndTheScheduledTransferMovesTheFilesThere()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("S3"))
        Dim photo As Integer = NewItem(c, album, "cloud.png", Png(20, 20, Color.Red))
        c.Get(Url("EditPhoto", "&PhotoId=" & photo))
        ' Making the photo the album's logo means the album's Logo path must move with the files,
        ' which the polling below waits for.
        c.Submit(P("EditPhoto") & "lnkAlbumLogo", Nothing, False)
        Dim s As String = P("AmazonS3")
        Dim bucket As String = Unique("b")
        ' a run moves a batch of ten: the other tests' albums wait, and the last run's time is forgotten
        SiteClient.Sql("DELETE FROM Renteren_upg_album WHERE ItemId <> @p0", album)
        File.Delete(SitePath("AWSOperationScheduler_UMG.txt"))
        Try
            c.Get(Url("AmazonS3"))
            ' A wrong key pair stops the wizard at its first step with Access denied; the second
            ' post uses the local S3 keys and moves on.
            c.Submit(s & "btnNextStep", Fields(s & "txtAccessKeyId", "someone-else", s & "txtSecretAccessKey", "x"))
            Assert.Contains("Access denied", c.Html)
            c.Submit(s & "btnNextStep", Fields(s & "txtAccessKeyId", "local-s3-access-key", s & "txtSecretAccessKey", "local-s3-secret-key"))
            c.Submit(s & "btnAdd", Fields(s & "txtBucket", bucket))
            Assert.Contains("<option selected=""selected"" value=""" & bucket & """>", c.Html)
            c.Submit(s & "btnNextStep")
            ' A batch of 10, the run size the comment above relies on.
            c.Submit(s & "btnNextStep", Fields(s & "txtBatchQuantity", "10"))
            c.Submit(s & "btnFinish")
            ' Finishing the wizard registers exactly one scheduled job of the gallery's transfer
            ' type.
            Assert.Equal(1, Int("SELECT COUNT(*) FROM Schedule WHERE TypeFullName = 'RenteRen.UltraPhotoGallery.Scheduling.AWSOperationScheduler, RenteRen.UltraPhotoGallery'"))

            c.Get("/Host.aspx")
            ' Runs the job from Host.aspx by posting back the link next to its type name; the
            ' postback target is taken from the __doPostBack call.
            c.Submit(Regex.Match(c.Html, "AWSOperationScheduler, RenteRen\.UltraPhotoGallery <a id=""[^""]*"" href=""javascript:__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value, Nothing, False)
            Dim address As String = SiteClient.BaseUrl & "/s3/" & bucket & "/Portals/0/"
            ' Polls up to 41 times, 500 ms apart (about 20 seconds), until the photo's Src and
            ' TnSrc and the album's Logo all begin with the bucket address.
            For wait As Integer = 0 To 40
                If Str("SELECT CONCAT(Src, TnSrc) FROM Renteren_upg_photo WHERE ItemId = @p0", photo).StartsWith(address) AndAlso Str("SELECT Logo FROM Renteren_upg_album WHERE ItemId = @p0", album).StartsWith(address) Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Dim src As String = Str("SELECT Src FROM Renteren_upg_photo WHERE ItemId = @p0", photo)
            Assert.StartsWith(address, src)
            Assert.StartsWith(address, Str("SELECT Logo FROM Renteren_upg_album WHERE ItemId = @p0", album))
            ' The local copy is gone after the move. The file is then served under the site's /s3/
            ' path with the same bytes as on disk there.
            Assert.False(File.Exists(Path.Combine(AlbumFolder(album), "1.cloud.png")))
            Dim fetched As New SiteClient()
            fetched.Get(src.Substring(SiteClient.BaseUrl.Length))
            Assert.Equal(File.ReadAllBytes(SitePath(src.Substring(SiteClient.BaseUrl.Length + 1))), fetched.Body)
            c.Get(Url(""))
            Assert.Contains(src, c.Html)
        Finally
            ' The escaped underscore in 'AWS\_%' matches a literal "_" instead of any one
            ' character.
            SiteClient.Sql("DELETE FROM Schedule WHERE TypeFullName LIKE 'RenteRen.UltraPhotoGallery.%'")
            SiteClient.Sql("DELETE FROM HostSettings WHERE SettingName LIKE 'AWS\_%'")
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub TiltViewer_TheUploadLinkShowsWithTheHostsS3SettingsAndPutsThePolicyFileIntoTheBucket()
        Dim c As SiteClient = Host()
        Dim s As String = P("Appearance") & "TiltViewerAppearance$"
        Dim bucket As String = Unique("tilt")
        c.Get(Url("Appearance", "&Presentation=TiltViewer"))
        Assert.Contains(s & "btnSave", c.Html)
        ' Without host S3 settings the appearance screen shows Save but no upload link.
        Assert.DoesNotContain(s & "lnkUpload", c.Html)
        Directory.CreateDirectory(SitePath("s3/" & bucket))
        ' REPLACE INTO writes the three host settings for this bucket, whose folder is made just
        ' before.
        SiteClient.Sql("REPLACE INTO HostSettings (SettingName, SettingValue) VALUES ('AWS_AccessKeyId_UMG', 'local-s3-access-key'), ('AWS_SecretAccessKey_UMG', 'local-s3-secret-key'), ('AWS_Bucket_UMG', @p0)", bucket)
        Try
            c.Get(Url("Appearance", "&Presentation=TiltViewer"))
            c.Submit(s & "lnkUpload", Nothing, False)
            ' The upload reports through a script alert and copies crossdomain.xml byte for byte
            ' into the bucket folder.
            Assert.Equal("File uploaded", Alert(c.Html))
            Assert.Equal(File.ReadAllBytes(SitePath("DesktopModules/UltraMediaGallery/crossdomain.xml")), File.ReadAllBytes(SitePath("s3/" & bucket & "/crossdomain.xml")))
        Finally
            SiteClient.Sql("DELETE FROM HostSettings WHERE SettingName LIKE 'AWS\_%'")
        End Try
    End Sub

    <Fact>
    Public Sub Search_TheHostIndexHoldsOneItemPerAlbumAndPhotoAndTheSearchModuleFindsAKeyword()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim title As String = Unique("Se")
        Dim album As Integer = NewAlbum(c, title)
        Dim photo As Integer = NewItem(c, album, "needle.png", Png(20, 20, Color.Red))
        c.Get("/Host.aspx")
        ' Indexing from Host.aspx is expected to give one search item keyed AlbumId=<album> under
        ' the album title, and one keyed PhotoId=<photo> whose Guid holds both ids.
        c.Submit("cmdIndex")
        Assert.Equal(1, Int("SELECT COUNT(*) FROM SearchItem WHERE ModuleId = @p0 AND SearchKey = @p1 AND Title = @p2", ModuleId, "AlbumId=" & album, title))
        Assert.Equal("AlbumId=" & album & "&PhotoId=" & photo, Str("SELECT Guid FROM SearchItem WHERE ModuleId = @p0 AND SearchKey = @p1 AND Title = 'needle'", ModuleId, "PhotoId=" & photo))

        Dim page As Integer() = SidePage("Search")
        Dim s As String = "ctr" & page(1) & "$SearchSettings$"
        Try
            c.Get(SettingsUrl(page))
            c.Submit(s & "btnUpdate", Fields(s & "cboModules", ModuleId & "|" & TabId, s & "SearchMode", "rdoWord"))
            c.Get(PageUrl(page))
            ' In word mode "need" finds nothing, being only part of needle; the whole word finds
            ' the one photo and links to it with AlbumId and PhotoId.
            c.Submit("ctr" & page(1) & "$Search$btnSearch", Fields("ctr" & page(1) & "$Search$txtKeyword", "need"))
            Assert.Contains("No photos found.", c.Html)
            c.Submit("ctr" & page(1) & "$Search$btnSearch", Fields("ctr" & page(1) & "$Search$txtKeyword", "needle"))
            Assert.Contains("1 photo(s) found.", c.Html)
            Assert.Contains("href=""/Default.aspx?tabid=" & TabId & "&amp;AlbumId=" & album & "&amp;PhotoId=" & photo & """", c.Html)
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
            ClearItems()
        End Try
    End Sub

End Class
