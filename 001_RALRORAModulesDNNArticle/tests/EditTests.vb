Imports System.Text
Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

''' <summary>Job 1: the article editor.</summary>
Public Class EditTests
    ''' <summary>
    ''' Bytes uploaded as pic.png through the article's image control; the test checks only where
    ''' the file lands and what Url is stored.
    ''' </summary>
    Private Shared ReadOnly Png As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAIAAAACCAIAAAD91JpzAAAAEklEQVR4nGP4z8DAwMDAwMAAAB8AA/3Y0G8AAAAASUVORK5CYII=")

    ''' <summary>
    ''' A single long scenario, run as host on the editor of module List(1): a full article, two
    ''' more, then an attachment, a page, a related article, a version rollback, a delete and a
    ''' refused empty title. Settings and the extra field are put back in Finally even when an
    ''' assertion fails.
    ''' </summary>
    <Fact>
    Public Sub Editor_AddsArticlesWithTheirPartsKeepsVersionsDeletesAndMails()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "EditDNNArticle")
        Dim catA As String = Unique("News"), catB As String = Unique("Sport")
        NewCategory(catA) : NewCategory(catB)
        ' The returned field id names the form field ef<id> that ctlExtraFieldList builds for this
        ' TextBox field.
        Dim fieldId As Integer = CInt(SiteClient.Sql("CALL RALRORA_ExtraFieldAdd(@p0, '<MyTextBoxType><Tag>Color</Tag><Title>Color</Title></MyTextBoxType>', 'TextBox', 1)", List(1)))
        ' The snapshot is taken before any setting changes, so RestoreSettings can delete
        ' everything and put back exactly what was there, leaving settings that were absent absent
        ' again.
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "TagEnter", "2")
        Setting(List(1), "AllowVersion", "True")
        Setting(List(1), "AllowExtraField", "True")
        Setting(List(1), "IsSendEmail", "True")
        Setting(List(1), "Email", "editor@localhost")
        Setting(List(1), "ViewTab", Detail(0).ToString)
        ' Taken before the first save; MailSince counts files written from one second before this
        ' moment, so older mail is left out.
        Dim started As DateTime = DateTime.UtcNow
        Try
            ' an article with categories, tags, publish date, an image and an extra field value
            Dim first As String = Unique("First")
            host.Get(EditUrl())
            ' Posted as multipart with __EVENTTARGET set to cmdUpdate, so the image upload and the
            ' save happen in one request.
            Dim fields As New Dictionary(Of String, String) From {
                {"__EVENTTARGET", p & "cmdUpdate"}, {"__EVENTARGUMENT", ""},
                {p & "txtTitle", first}, {p & "ctlSummary", "A summary"}, {p & "txtContent", "<p>The content</p>"},
                {CategoryBox(host.Html, catA), "on"}, {CategoryBox(host.Html, catB), "on"},
                {p & "ats$inputtxt", "red,green"}, {p & "txtPublishDate", "1/2/2025"}, {p & "txtPublishTime", "10:30"},
                {p & "myExtraField$ef" & fieldId & "$txtValue", "blue"}, {p & "chkApproved", "on"}}
            ' UrlControl's Page_Load runs before the update is handled; with no folder set it
            ' saves the file under the home folder and puts the bare name pic.png into the Url
            ' box.
            host.PostMultipart(Nothing, fields, p & "ctlURL$fileUpload", "pic.png", Png)
            Dim id As Integer = ArticleId(first)
            Assert.Equal(2L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleAssignedCategories WHERE ArticleID = @p0", id)))
            ' GROUP_CONCAT sorts the tags, so "red,green" as typed compares as "green,red".
            Assert.Equal("green,red", CStr(SiteClient.Sql("SELECT GROUP_CONCAT(t.Tag ORDER BY t.Tag) FROM RALRORA_DNNArticleTag t JOIN RALRORA_DNNArticleTagInArticle a ON a.TagID = t.ItemId WHERE a.ArticleID = @p0", id)))
            Assert.Equal("pic.png", CStr(SiteClient.Sql("SELECT URL FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            Assert.True(IO.File.Exists(IO.Path.Combine(SiteClient.SiteDir, "Portals/0/pic.png")))
            Assert.Equal(New DateTime(2025, 1, 2, 10, 30, 0), CDate(SiteClient.Sql("SELECT PublishDate FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            ' The value typed into the ef<id> text box comes back through ExtraValue as the
            ' TextBox's Text element in the stored XML.
            Assert.Contains("<Text>blue</Text>", CStr(SiteClient.Sql("SELECT ExtraFields FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            ' The predicate form of Assert.Contains passes if any message since started was sent
            ' to the configured address and names the article.
            Assert.Contains(MailSince(started), Function(m) m.Contains("To: editor@localhost") AndAlso m.Contains(first))

            ' two more, one of them related to the first
            Dim second As String = Unique("Second"), third As String = Unique("Third")
            AddArticle(host, second, {catA})
            Dim thirdId As Integer = AddArticle(host, third, {catB})

            ' an attachment, a second page and a related article on the first
            host.Get(EditUrl(id))
            ' cmdAdd of the files control is the event target, so the title and the file reach the
            ' server in the same request that adds the attachment.
            host.PostMultipart(Nothing, New Dictionary(Of String, String) From {{"__EVENTTARGET", p & "myFiles$cmdAdd"}, {"__EVENTARGUMENT", ""}, {p & "myFiles$txtTitle", "Price list"}}, p & "myFiles$FileCtl", "prices.txt", Encoding.UTF8.GetBytes("prices"))
            Assert.Equal("Price list", CStr(SiteClient.Sql("SELECT Title FROM RALRORA_DNNArticleFile WHERE ArticleID = @p0", id)))
            ' the hidden attachment downloads as the file alone
            Dim viewer As New SiteClient() With {.UserAgent = "Mozilla/5.0"}
            viewer.Login("host", "host").Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            ' The attachment link posts back with an empty argument; its target is taken from the
            ' link whose text is the attachment's title.
            viewer.Submit(Regex.Match(viewer.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)""[^>]*>Price list<").Groups(1).Value, Nothing, False)
            Assert.Equal("prices", Encoding.UTF8.GetString(viewer.Body))
            ' The body is exactly the six bytes of the file and Content-Length agrees, so no page
            ' markup follows the file.
            Assert.Equal("6", viewer.Headers("Content-Length"))
            ' The editor's tabs are script links on mnEdit; LinkArgument takes the argument of the
            ' tab labelled "Pages", and PostBack replays it with the form's current fields.
            PostBack(host, p & "mnEdit", LinkArgument(host.Html, "Pages"))
            host.Submit(p & "myPage$cmdAddPage", Nothing, False)
            host.Submit(p & "myPage$cmdSavePage", New Dictionary(Of String, String) From {{p & "myPage$txtPageTitle", "Part two"}, {p & "myPage$txtPage", "<p>The second page</p>"}}, False)
            ' The page content is stored HTML-encoded.
            Assert.Equal("&lt;p&gt;The second page&lt;/p&gt;", CStr(SiteClient.Sql("SELECT Content FROM RALRORA_DNNArticlePage WHERE ArticleID = @p0 AND Title = 'Part two'", id)))
            PostBack(host, p & "mnEdit", LinkArgument(host.Html, "Related articles"))
            host.Submit(p & "myRelatedArticles$cmdSearch", New Dictionary(Of String, String) From {{p & "myRelatedArticles$txtKey", second}})
            ' LinkTarget searches only after the second title's first appearance, so the add link
            ' comes from that result row.
            host.Submit(LinkTarget(host.Html, "cmdAddRelated", second), Nothing, False)
            Assert.Equal(1L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleRelate WHERE ArticleId = @p0 AND RArticleId = @p1", id, ArticleId(second))))
            ' an article number that no article has finds nothing to add
            host.Submit(p & "myRelatedArticles$cmdSearch", New Dictionary(Of String, String) From {{p & "myRelatedArticles$txtKey", "999999"}})
            ' After a search for a number no article has, the second article still shows as
            ' related, but no row offers an add link.
            Assert.Contains(second, host.Html)
            Assert.DoesNotContain("cmdAddRelated", host.Html)

            ' a change keeps the old article as a version, and rollback restores it
            host.Get(EditUrl(id))
            host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "txtTitle", first & " changed"}}, False)
            Assert.Equal(first & " changed", CStr(SiteClient.Sql("SELECT Title FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            host.Get(EditUrl(id))
            PostBack(host, p & "mnEdit", LinkArgument(host.Html, "Versions"))
            Assert.Contains(first, host.Html)
            ' LinkTarget takes the first cRollBack link; the title check that follows shows the
            ' original title came back.
            host.Submit(LinkTarget(host.Html, "cRollBack"), Nothing, False)
            Assert.Equal(first, CStr(SiteClient.Sql("SELECT Title FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))

            ' delete
            host.Get(EditUrl(thirdId))
            host.Submit(p & "cmdDelete", Nothing, False)
            Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle WHERE ItemID = @p0", thirdId)))

            ' an empty title is refused
            Dim count As Long = CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle"))
            host.Get(EditUrl())
            ' The count is taken before the attempt, so an unchanged count together with the
            ' message shows that nothing was saved.
            host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "txtTitle", ""}, {p & "txtContent", "No title"}}, False)
            Assert.Contains("The title is required.", host.Html)
            Assert.Equal(count, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle")))
        Finally
            ' Runs even when an assertion fails, so later tests see the module as it was.
            RestoreSettings(List(1), saved)
            SiteClient.Sql("DELETE FROM RALRORA_ExtraField WHERE ItemID = @p0", fieldId)
        End Try
    End Sub

    <Fact>
    Public Sub Editor_ShowsAnArticlesHtmlAsTypedAndASecondSaveKeepsIt()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "EditDNNArticle")
        ' The markup, apostrophes and ampersands test that nothing is encoded or decoded one time
        ' too many between form, database and page.
        Dim summary As String = "<p>It's a <b>summary</b> & more</p>", content As String = "<p>Tom's <i>content</i> & co</p>"
        Dim id As Integer = AddArticle(host, Unique("Typed"), {}, New Dictionary(Of String, String) From {{"ctlSummary", summary}, {"txtContent", content}})
        ' ApprovedDate is read as 'none' when null, so a single string comparison covers all three
        ' columns after the second save.
        Dim stored As String = CStr(SiteClient.Sql("SELECT CONCAT(Description, '|', Content, '|', IFNULL(ApprovedDate, 'none')) FROM RALRORA_DNNArticle WHERE ItemID = @p0", id))
        host.Get(EditUrl(id))
        Dim fields As Dictionary(Of String, String) = SiteClient.FormFields(host.Html)
        Assert.Equal(summary & "|" & content, fields(p & "ctlSummary") & "|" & fields(p & "txtContent"))
        ' Saving with no fields changed re-posts what the editor showed; any extra encoding or
        ' decoding on the way would make the stored text differ.
        host.Submit(p & "cmdUpdate", Nothing, False)
        Assert.Equal(stored, CStr(SiteClient.Sql("SELECT CONCAT(Description, '|', Content, '|', IFNULL(ApprovedDate, 'none')) FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
        ' An anonymous client must see the summary inside its div exactly as typed.
        Assert.Contains("<div class=""DNNArticleSummary"">" & summary & "</div>", New SiteClient().Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id))
    End Sub

    ''' <summary>
    ''' Runs with S3 enabled against a local store folder: the attachment's URL must name the
    ''' bucket, its key must exist as a file in the store, the download must reach the store, and
    ''' deleting the attachment removes that file.
    ''' </summary>
    <Fact>
    Public Sub Attachment_KeptInS3DownloadsFromTheStoreAndIsDeletedFromTheBucket()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "EditDNNArticle")
        Dim category As String = Unique("Files")
        NewCategory(category)
        ' A fresh bucket per run keeps files from earlier runs out of the existence checks.
        Dim bucket As String = "art" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim store As String = IO.Path.Combine(SiteClient.SiteDir, "s3", bucket)
        IO.Directory.CreateDirectory(store)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "EnableS3", "True")
        Setting(List(1), "S3AccessKey", "local-s3-access-key")
        Setting(List(1), "S3SecurityKey", "local-s3-secret-key")
        Setting(List(1), "S3Bluk", bucket)
        Try
            Dim title As String = Unique("Stored")
            Dim id As Integer = AddArticle(host, title, {category})
            host.Get(EditUrl(id))
            host.PostMultipart(Nothing, New Dictionary(Of String, String) From {{"__EVENTTARGET", p & "myFiles$cmdAdd"}, {"__EVENTARGUMENT", ""}, {p & "myFiles$txtTitle", "Stored list"}}, p & "myFiles$FileCtl", "stored.txt", Encoding.UTF8.GetBytes("stored bytes"))
            Dim address As String = CStr(SiteClient.Sql("SELECT URL FROM RALRORA_DNNArticleFile WHERE ArticleID = @p0", id))
            ' The pattern accepts any digits before the file name, so the key is checked only by
            ' its shape.
            Assert.Matches("^http://s3\.amazonaws\.com/" & bucket & "/0/1/\d*stored\.txt$", address)
            ' The key is everything after the bucket; the same key is the file's path under the
            ' store folder.
            Dim key As String = address.Substring(("http://s3.amazonaws.com/" & bucket & "/").Length)
            Assert.True(IO.File.Exists(IO.Path.Combine(store, key)))
            Dim viewer As New SiteClient() With {.UserAgent = "Mozilla/5.0"}
            viewer.Login("host", "host").Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            viewer.Submit(Regex.Match(viewer.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)""[^>]*>Stored list<").Groups(1).Value, Nothing, False)
            ' The viewer ends at the store's own address under /s3 for the same key, not at the
            ' article page.
            Assert.Equal(SiteClient.BaseUrl & "/s3/" & bucket & "/" & key, viewer.Url)
            Assert.Equal("stored bytes", Encoding.UTF8.GetString(viewer.Body))
            host.Get(EditUrl(id))
            ' With one attachment, the first cmdDeleteFile link is that attachment's.
            host.Submit(LinkTarget(host.Html, "cmdDeleteFile"), Nothing, False)
            Assert.False(IO.File.Exists(IO.Path.Combine(store, key)))
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub
End Class
