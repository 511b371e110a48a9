Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit
Imports RenteRen.UltraPhotoGallery.Tests.SideModuleTests

''' <summary>The rules the shop, the downloads and the calendar rest on, through the running site.</summary>
Public Class SideModuleRuleTests

    ''' <summary>
    ''' Walks one photo with a two-byte attachment through both download gates. While the item is
    ''' free, the album's view roles decide. Once a module price is set, only a finished invoice
    ''' line for that photo lets the bytes through, whatever roles the caller has.
    ''' </summary>
    <Fact>
    Public Sub Download_APricedItemNeedsItsPurchaseAndAFreeOneAViewRoleOfItsAlbum()
        Dim c As SiteClient = Host()
        ClearItems()
        Try
            SetSetting(ModuleId, "ViewPermission", "True")
            SetSetting(ModuleId, "ShowLinkedDownload", "True")
            ' Ticking only the first role box (ctl00) leaves the new album viewable by
            ' Administrators alone, which the next line checks before any download is tried.
            Dim album As Integer = NewAlbum(c, Unique("Dv"), New Dictionary(Of String, String) From {{P("AddStdAlbum") & "RolePicker3$rptRoles$ctl00$chkPermission", "on"}})
            Assert.Equal("Administrators", Str("SELECT ViewRoles FROM Renteren_upg_album WHERE ItemId = @p0", album))
            Dim photo As Integer = NewItem(c, album, "kept.png", Png(20, 20, Color.Red))
            Attach(c, photo, New Byte() {1, 2})
            ' The photo's id doubles as the DownloadId, as the invoice lines below also store it
            ' in both columns.
            Dim download As String = Pages & "Download.aspx?DownloadId=" & photo
            Dim member As SiteClient = New SiteClient().Login("user", "user"), admin As SiteClient = New SiteClient().Login("admin", "admin")
            ' The member lacks the Administrators role, so the page answers with text. The
            ' administrator on the next lines gets the exact bytes {1, 2}.
            Assert.Equal("You may not view this item.", member.Get(download))
            admin.Get(download)
            Assert.Equal(New Byte() {1, 2}, admin.Body)

            ' With a price of 3 the sale check wins: an anonymous visitor and even the
            ' administrator, who may view the album, are now refused.
            SetSetting(ModuleId, "Price", "3")
            Assert.Equal("This item is for sale: please buy it first.", New SiteClient().Get(download))
            Assert.Equal("This item is for sale: please buy it first.", admin.Get(download))
            For Each buyer As Integer In {2, 3}
                ' The comparison buyer = 3 is sent as the Finished value, so user 2's invoice
                ' stays open (False) and user 3's is finished (True). The next insert then adds a
                ' line for the photo to the invoice just made, found as MAX(ItemId).
                SiteClient.Sql("INSERT INTO Renteren_upg_invoice (PortalId, UserId, Currency, Finished) VALUES (0, @p0, 'USD', @p1)", buyer, buyer = 3)
                SiteClient.Sql("INSERT INTO Renteren_upg_invoiceitem (InvoiceId, PhotoId, DownloadId, Price) SELECT MAX(ItemId), @p0, @p0, 3 FROM Renteren_upg_invoice", photo)
            Next
            ' the member's invoice is paid, the administrator's is not
            Assert.Equal("This item is for sale: please buy it first.", admin.Get(download))
            ' The finished invoice alone opens the download, so the member gets {1, 2} although
            ' the album's view roles still shut her out.
            member.Get(download)
            Assert.Equal(New Byte() {1, 2}, member.Body)
        Finally
            ' Drops every setting the test wrote, the price included, so later tests see a free
            ' gallery.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
            ClearItems()
        End Try
    End Sub

    ''' <summary>
    ''' Sends four Completed notifications for one open 2.50 USD invoice, each off in one field
    ''' except the last, and reads Finished after each.
    ''' </summary>
    <Fact>
    Public Sub Ipn_APaymentToAnotherReceiverOfLessOrInAnotherCurrencyLeavesTheInvoiceOpen()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim photo As Integer = NewItem(c, NewAlbum(c, Unique("Ip")), "sold.png", Png(20, 20, Color.Red))
        ' The shopping-cart test in SideModuleTests shows an IPN answering UNVERIFIED until its
        ' txn_id is written to this file.
        Dim verified As String = SitePath("paypal/verified.txt")
        Try
            SellDownloads(c)
            SiteClient.Sql("INSERT INTO Renteren_upg_invoice (PortalId, UserId, Currency, Finished) VALUES (0, 3, 'USD', 0)")
            Dim invoice As Integer = Int("SELECT MAX(ItemId) FROM Renteren_upg_invoice")
            SiteClient.Sql("INSERT INTO Renteren_upg_invoiceitem (InvoiceId, PhotoId, DownloadId, Price) VALUES (@p0, @p1, @p1, 2.50)", invoice, photo)
            ' In order: wrong receiver, 2.49 (one cent short), EUR instead of USD, and 3.00 USD to
            ' the seller; only the last matches the receiver, currency and amount checks against
            ' the 2.50 line.
            Dim payments As String() = {
                "receiver_email=someone%40example.com&mc_gross=2.50&mc_currency=USD",
                "receiver_email=seller%40example.com&mc_gross=2.49&mc_currency=USD",
                "receiver_email=seller%40example.com&mc_gross=2.50&mc_currency=EUR",
                "receiver_email=seller%40example.com&mc_gross=3.00&mc_currency=USD"}
            ' All four ids are listed before any post, so verification never decides here and each
            ' refusal comes from the payment fields alone.
            File.WriteAllLines(verified, {"R1", "R2", "R3", "R4"})
            For i As Integer = 0 To payments.Length - 1
                PostIpn("invoice=" & invoice & "&payment_status=Completed&txn_id=R" & (i + 1) & "&" & payments(i))
                ' Trace: i = 0, 1 and 2 expect Finished 0; i = 3 expects 1, so paying more than
                ' the price still finishes the invoice.
                Assert.Equal(If(i = 3, 1, 0), Int("SELECT Finished FROM Renteren_upg_invoice WHERE ItemId = @p0", invoice))
            Next
            ' The invoice keeps the amount actually paid, 3.00, not its 2.50 price.
            Assert.Equal("3.00", Str("SELECT PaidAmount FROM Renteren_upg_invoice WHERE ItemId = @p0", invoice))
        Finally
            File.Delete(verified)
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub Cart_AVisitorsItemsMoveIntoTheUsersCartWhenSheSignsInAndOnlyAUserConfirmsAnOrder()
        Dim c As SiteClient = Host()
        ClearItems()
        Dim album As Integer = NewAlbum(c, Unique("Vc"))
        Dim a As Integer = NewItem(c, album, "a.png", Png(20, 20, Color.Red)), b As Integer = NewItem(c, album, "b.png", Png(20, 20, Color.Blue))
        Dim cart As Integer() = SidePage("ShoppingCart")
        Try
            SellDownloads(c)
            Dim visitor As New SiteClient()
            ' The anonymous visitor's cart is kept apart from any user: after adding a and b and
            ' removing a, the markup shows only b while user 3 still has no cart rows.
            Callback(visitor, PageUrl(cart), "ShoppingCart", "add|" & a & "|tnA")
            Callback(visitor, PageUrl(cart), "ShoppingCart", "add|" & b & "|tnB")
            Dim left As String = Callback(visitor, PageUrl(cart), "ShoppingCart", "remove|" & a)
            Assert.DoesNotContain(">a</span>", left)
            Assert.Contains(">b</span>", left)
            Assert.Equal(0, Int("SELECT COUNT(*) FROM Renteren_upg_cartitem WHERE UserId = 3"))
            ' A visitor who tries to confirm an order is sent to the login page, so no invoice is
            ' made before signing in.
            visitor.Get(PageUrl(cart, "&ctl=ConfirmOrder&mid=" & cart(1)))
            Assert.Contains("/Login.aspx", visitor.Url)

            ' The same client then signs in; the cart it built anonymously now lists b, and user
            ' 3's rows hold exactly b, so a's earlier removal carries over.
            visitor.Login("user", "user")
            Assert.Contains(">b</span>", Callback(visitor, PageUrl(cart), "ShoppingCart", "list"))
            Assert.Equal(b.ToString(), Str("SELECT GROUP_CONCAT(PhotoId) FROM Renteren_upg_cartitem WHERE UserId = 3"))
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", ModuleId)
            ' Cart rows of every user are wiped, because this test leaves b in user 3's cart.
            SiteClient.Sql("DELETE FROM Renteren_upg_cartitem")
            ClearItems()
        End Try
    End Sub

    <Fact>
    Public Sub PhotoCalendar_ThePhotosOfOneDayShareItsCellAndAnotherDayHasItsOwn()
        Dim c As SiteClient = Host()
        ClearItems()
        ' month is the first of last month, so AddDays(9) and AddDays(10) are the 10th and the
        ' 11th; a and b share the 10th at 8:00 and 20:00, c is on the 11th.
        Dim month As Date = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(-1)
        Dim album As Integer = NewAlbum(c, Unique("Cg"))
        NewItem(c, album, "a.jpg", Jpeg(Color.Red, month.AddDays(9).AddHours(8)))
        NewItem(c, album, "b.jpg", Jpeg(Color.Green, month.AddDays(9).AddHours(20)))
        NewItem(c, album, "c.jpg", Jpeg(Color.Blue, month.AddDays(10).AddHours(8)))
        Dim page As Integer() = SidePage("PhotoCalendar")
        Dim s As String = "ctr" & page(1) & "$PhotoCalendarSettings$"
        ' Pulls the single-digit photo count under a day's link; a day without a cell, or one with
        ' ten or more photos, gives an empty string.
        Dim cell As Func(Of String, Integer, String) = Function(html, day) Regex.Match(html, "'DayLink'>" & day & "</a><br /><img src='[^']*'><br />(\d) photo").Groups(1).Value
        Try
            c.Get(SettingsUrl(page))
            c.Submit(s & "btnUpdate", Fields(s & "cboMonths", month.ToString("yyyyMM"), s & "chkGroupbyTakendate", "on"))
            c.Get(PageUrl(page))
            ' Grouped by taken date in last month, the 10th shows 2 and the 11th shows 1, so the
            ' hours of a and b do not split them.
            Assert.Equal("2 1", cell(c.Html, 10) & " " & cell(c.Html, 11))
            c.Get(SettingsUrl(page))
            ' With no month chosen and the grouping box sent as Nothing, today's cell is expected
            ' to hold all three uploads, since each was created today.
            c.Submit(s & "btnUpdate", Fields(s & "cboMonths", "", s & "chkGroupbyTakendate", Nothing))
            c.Get(PageUrl(page))
            Assert.Equal("3", cell(c.Html, Date.Now.Day))
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
            ClearItems()
        End Try
    End Sub

End Class
