Imports System.IO
Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

' The tests share the list module's settings and the articles' counters, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The publishing jobs through the running site, on the articles that install imports.</summary>
Public Class JobTests
    Private Shared Function Int(sql As String, ParamArray values As Object()) As Integer
        Return Convert.ToInt32(SiteClient.Sql(sql, values))
    End Function

    Private Shared Function Titles(html As String) As List(Of String)
        ' Titles keep page order, so ordered comparisons below test the sort too. The [^<]* group
        ' only captures link text that contains no tags.
        Return Regex.Matches(html, "<h3 class=""pf_title""><a[^>]*>([^<]*)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ''' <summary>
    ''' This runs once, when the class is first used, so every test shares the same details tab id.
    ''' </summary>
    Private Shared ReadOnly DetailsTab As Integer = Int("SELECT TabID FROM Tabs WHERE TabName = 'Details Page'")

    ''' <summary>The __doPostBack target of the link that follows the text (a row of a host page's list).</summary>
    Friend Shared Function LinkAfter(html As String, text As String) As String
        ' For example, text "RalroRio_Publish 01.00.00" followed by an anchor whose href is
        ' javascript:__doPostBack(&#39;target&#39; yields "target". A failed match yields an empty
        ' string.
        Return Regex.Match(html, Regex.Escape(text) & "[^<]*<a id=""[^""]*"" href=""javascript:__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value
    End Function

    Friend Shared Function HostPage() As SiteClient
        ' The client logs in as host and then sits on Host.aspx, so the caller's next Submit posts
        ' back from that page.
        Dim c As SiteClient = New SiteClient().Login("host", "host")
        c.Get("/Host.aspx")
        Return c
    End Function

    <Fact>
    Public Sub List_ShowsTheImportedArticles_ATagLinkNarrowsThem()
        ' PageOf gives the tab id at index 0 and the module id at index 1, as all tests use them.
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        Dim c As New SiteClient()
        Dim html As String = c.Get("/Default.aspx?tabid=" & page(0))
        Assert.Equal(5, Titles(html).Count)
        ' The tag link is found by its anchor text "city"; its href is HTML-encoded, hence the
        ' decode before requesting it.
        Dim tagLink As String = Regex.Match(html, "href=""([^""]*pftagid=\d+)"">city<").Groups(1).Value
        Dim tagged As List(Of String) = Titles(c.Get(System.Web.HttpUtility.HtmlDecode(tagLink)))
        ' Both lists are sorted, so only membership is checked, not the order in which the list
        ' shows them.
        Assert.Equal(New String() {"Harbour bridge reopens", "Council approves new park"}.OrderBy(Function(t) t), tagged.OrderBy(Function(t) t))
        ' a search whose date fields were left empty
        Assert.Equal(New String() {"Harbour bridge reopens"}, Titles(c.Get("/Default.aspx?tabid=" & page(0) & "&sKeywords=bridge&sBeginDate=&sEndDate=")).ToArray())
    End Sub

    <Fact>
    Public Sub List_PagesThroughTheArticles()
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        ' REPLACE INTO inserts or overwrites the setting. With two per page, the five articles
        ' fall into pages of 2, 2 and 1, so a link to page 3 must appear.
        SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, 'ArticlesPerPage', '2')", page(1))
        Try
            Dim c As New SiteClient()
            Dim first As List(Of String) = Titles(c.Get("/Default.aspx?tabid=" & page(0)))
            Assert.Equal(2, first.Count)
            Assert.Contains("CurrentPage=3", c.Html)
            Dim last As List(Of String) = Titles(c.Get("/Default.aspx?tabid=" & page(0) & "&CurrentPage=3"))
            Assert.Equal(1, last.Count)
            ' The lone article on the last page must not repeat one from the first.
            Assert.DoesNotContain(last(0), first)
            ' an article limited to roles is paged for no visitor outside them
            SiteClient.Sql("UPDATE PF_Publish_Article SET RequiredAuthorizationForList = 1 WHERE ArticleID = 3")
            ' Pages 1 and 2 together hold the four articles left once article 3 is hidden from
            ' anonymous visitors.
            Dim shown As List(Of String) = Titles(c.Get("/Default.aspx?tabid=" & page(0))).Concat(Titles(c.Get("/Default.aspx?tabid=" & page(0) & "&CurrentPage=2"))).ToList()
            ' The flag is reset before the assertions, so a failure does not leave article 3
            ' hidden for later tests.
            SiteClient.Sql("UPDATE PF_Publish_Article SET RequiredAuthorizationForList = 0 WHERE ArticleID = 3")
            Assert.Equal(4, shown.Count)
            Assert.DoesNotContain("Museum night returns", shown)
            ' inside a category the page links carry the filter in DNN's path form (pfcatid/3)
            Assert.Equal(New String() {"Museum night returns", "Interview with the festival director"}, Titles(c.Get("/Default.aspx?tabid=" & page(0) & "&pfcatid=3")).ToArray())
            SiteClient.Sql("UPDATE ModuleSettings SET SettingValue = '1' WHERE ModuleID = @p0 AND SettingName = 'ArticlesPerPage'", page(1))
            c.Get("/Default.aspx?tabid=" & page(0) & "&pfcatid=3")
            Dim nextPage As String = Regex.Match(c.Html, "href=""([^""]*pfcatid/3[^""]*CurrentPage=2)""").Groups(1).Value
            Assert.Equal(New String() {"Interview with the festival director"}, Titles(c.Get(System.Web.HttpUtility.HtmlDecode(nextPage))).ToArray())
            ' with link buttons a page change binds again after Page_Load, and each tag still shows once
            Dim second As List(Of String) = Titles(c.Get("/Default.aspx?tabid=" & page(0) & "&CurrentPage=2"))
            ' These tags are counted on page 2 as reached by address, as a baseline for the
            ' postback below.
            Dim tags As Integer = Regex.Matches(c.Html, "pftagid=").Count
            SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, 'PagingType', 'Other')", page(1))
            c.Get("/Default.aspx?tabid=" & page(0))
            ' Asking for the postback target ending lbPagingControl_2_2 moves to page 2 the
            ' link-button way. The result must match the address-based page 2 in both titles and
            ' tag count.
            Dim paged As String = c.Submit(Regex.Match(c.Html, "__doPostBack\(&#39;([^&]*lbPagingControl_2_2)&#39;").Groups(1).Value, Nothing, False)
            Assert.Equal(second, Titles(paged))
            Assert.Equal(tags, Regex.Matches(paged, "pftagid=").Count)
        Finally
            ' Both overrides are removed whatever failed, so other tests see the default paging.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName IN ('ArticlesPerPage', 'PagingType')", page(1))
        End Try
    End Sub

    <Fact>
    Public Sub Templates_ChosenInTheSettings_RenderTheArticles()
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        ' The module settings screen needs an administrator.
        Dim c As SiteClient = New SiteClient().Login("admin", "admin")
        Try
            ' Each entry gives the template file, the list content and a fragment that only a
            ' working render of that template shows.
            For Each choice As String() In {New String() {"Carousel.ascx", "Articles", ">Council approves new park<"}, New String() {"Slideshow.ascx", "Articles", ">Council approves new park<"},
                                            New String() {"Slideshow_Cassiopeia.ascx", "Articles", ">Council approves new park<"}, New String() {"Categories.ascx", "Category", ">Sports<"},
                                            New String() {"Issues.ascx", "Issue", ">Spring issue<"}, New String() {"Article.ascx", "Articles", "<h2 class=""pf_title"">Museum night returns</h2>"}}
                c.Get("/Default.aspx?tabid=" & page(0) & "&ctl=Module&ModuleId=" & page(1))
                c.Submit("cmdUpdate", New Dictionary(Of String, String) From {{"ModuleSettings$ddlTemplate", choice(0)}, {"ModuleSettings$ddlListContent", choice(1)}}, asButton:=False)
                ' The single-article template shows nothing without an ArticleID, so the page is
                ' reloaded with article 3.
                If choice(0) = "Article.ascx" Then c.Get("/Default.aspx?tabid=" & page(0) & "&ArticleID=3")
                Assert.Contains(choice(2), c.Html)
                ' the slideshow and the carousel keep running after a postback of the page
                If choice(0) = "Slideshow.ascx" Then Assert.Contains(".tabs('#mainscroll" & page(1), c.Submit(Nothing))
                If choice(0) = "Carousel.ascx" Then Assert.Contains("PFPu.jQ('#mainscroll" & page(1) & "').scrollable(", c.Submit(Nothing))
                ' the carousel's and slideshows' scripts find the template's container by the module's id
                Assert.Contains("<div id=""mainscroll" & page(1) & """>", c.Html)
            Next
        Finally
            ' Deleting every setting of the module returns it to its defaults.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
        End Try
    End Sub

    <Fact>
    Public Sub IssueList_ShowsTheCoverStoryStoredForTheIssue()
        Dim page As Integer() = SiteClient.PageOf("PF-IssueList")
        Dim c As New SiteClient()
        ' With no cover story stored, article 3's title must not appear.
        Assert.DoesNotContain("Museum night returns", c.Get("/Default.aspx?tabid=" & page(0)))
        SiteClient.Sql("CALL PF_Publish_Issue_UpdateCoverStory(1, 3)")
        Try
            Assert.Contains(">Museum night returns</a>", c.Get("/Default.aspx?tabid=" & page(0)))
        Finally
            ' The cover story is cleared so the first assertion holds on the next run.
            SiteClient.Sql("UPDATE PF_Publish_Issue SET CoverStoryArticleID = NULL WHERE IssueID = 1")
        End Try
    End Sub

    <Fact>
    Public Sub Headers_ShowTheAuthorAndTheContentTypeOfTheAddress()
        Dim c As New SiteClient()
        Dim author As String = c.Get("/Default.aspx?tabid=" & SiteClient.PageOf("PF-AuthorHeader")(0) & "&pfauthid=2")
        Assert.Contains("<h2>Bruno Okafor</h2>", author)
        Assert.Contains("Bruno covers sports.", author)
        ' an address whose id is empty shows the page without the headers
        c.Get("/Default.aspx?tabid=" & SiteClient.PageOf("PF-AuthorHeader")(0) & "&pfauthid=")
        ' An empty id must not break the page; the status stays 200.
        Assert.Equal(200, c.Status)
        c.Get("/Default.aspx?tabid=" & SiteClient.PageOf("PF-ContentTypeHeader")(0) & "&pfContentTypeid=")
        Assert.Equal(200, c.Status)
        ' a content type as the dashboard would add it (kept: the module caches the portal's content types)
        If Int("SELECT COUNT(*) FROM PF_Publish_ContentType WHERE Name = 'Feature'") = 0 Then
            SiteClient.Sql("CALL PF_Publish_ContentType_Insert('Feature', '', -1, 0, 0, -1, 'en-US', -1, 'feature', 'Longer stories', 'Stories told at length.', 'feature', -1, '', '', -1, '', -1)")
        End If
        ' The header is requested with the id the insert produced, looked up by name.
        Dim header As String = c.Get("/Default.aspx?tabid=" & SiteClient.PageOf("PF-ContentTypeHeader")(0) & "&pfContentTypeid=" & Int("SELECT ContentID FROM PF_Publish_ContentType WHERE Name = 'Feature'"))
        Assert.Contains("<h2>Feature</h2>", header)
        Assert.Contains("Stories told at length.", header)
    End Sub

    <Fact>
    Public Sub ImagePicker_KeepsTheChosenImage_RemoveClearsIt()
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        Dim image As String = Path.Combine(SiteClient.SiteDir, "Portals", "0", "picker.png")
        ' The copy overwrites any leftover picker.png from an earlier run.
        File.Copy(Path.Combine(SiteClient.SiteDir, "DesktopModules", "RalroRioPublish", "Resources", "testdata", "images", "article1.png"), image, True)
        Try
            Dim c As SiteClient = New SiteClient().Login("admin", "admin")
            Dim settings As String = "/Default.aspx?tabid=" & page(0) & "&ctl=Module&ModuleId=" & page(1)
            c.Get(settings)
            ' The gallery address is cut from the settings page's window.open call up to the first
            ' ? or &. The query then points FckImageGalleryPage at "/Portals/0/".
            Dim gallery As String = Regex.Match(c.Html, "window.open\(&#39;([^?&]*)").Groups(1).Value & "?RootFolder=Portals/0/&CurrentFolder=&OutsideID=ctlNextButton"
            ' The gallery is fetched with a new, anonymous client, and the address is read from
            ' the setURL call written for picker.png.
            Dim chosen As String = Regex.Match(New SiteClient().Get(gallery), "setURL\('ctlNextButton', '([^']*picker.png)'\)").Groups(1).Value
            Assert.Equal("/Portals/0/picker.png", chosen)
            c.Get(settings)
            c.Submit("cmdUpdate", New Dictionary(Of String, String) From {{"ModuleSettings$ctlNextButton$hidden_filePath", chosen}}, asButton:=False)
            ' The chosen address is stored in "~" form.
            Assert.Equal("~/Portals/0/picker.png", SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'SlideNextButton'", page(1)))
            c.Get(settings)
            ' On reload, the hidden field shows the stored value again in site-path form.
            Assert.Equal(chosen, SiteClient.FormFields(c.Html)("ModuleSettings$ctlNextButton$hidden_filePath"))
            ' Saving without touching the picker must keep the image.
            c.Submit("cmdUpdate", asButton:=False)
            Assert.Equal("~/Portals/0/picker.png", SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'SlideNextButton'", page(1)))
            c.Get(settings)
            c.Submit("ModuleSettings$ctlNextButton$btnRemove")
            ' Remove empties the hidden field, and the following save deletes the setting, so the
            ' query returns null.
            Assert.Equal("", SiteClient.FormFields(c.Html)("ModuleSettings$ctlNextButton$hidden_filePath"))
            c.Submit("cmdUpdate", asButton:=False)
            Assert.Null(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'SlideNextButton'", page(1)))
        Finally
            File.Delete(image)
            ' The image file and the module's settings are removed whatever happened above.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
        End Try
    End Sub

    <Fact>
    Public Sub EmailAFriend_WritesTheMailAndCountsIt_AMissingAddressIsRefused()
        Dim mail As String = Path.Combine(SiteClient.SiteDir, "mail")
        ' A missing mail folder counts as zero files.
        Dim before As Integer = If(Directory.Exists(mail), Directory.GetFiles(mail, "*.eml").Length, 0)
        ' IFNULL covers an article that has never been e-mailed.
        Dim emails As Integer = Int("SELECT IFNULL(NumberOfEmails, 0) FROM PF_Publish_Article WHERE ArticleID = 2")
        Dim c As New SiteClient()
        c.Get("/Default.aspx?tabid=" & DetailsTab & "&ArticleID=2")
        ' The prefix is the detail control's field name up to its last "$", so every field of the
        ' form can be named from it.
        Dim prefix As String = Regex.Match(c.Html, "name=""([^""]*\$)tbToAddress""").Groups(1).Value
        c.Submit(prefix & "btnSendEmail", New Dictionary(Of String, String) From {{prefix & "tbFromAddress", "reader@localhost"}, {prefix & "tbToAddress", ""}, {prefix & "tbMessage", "Look"}})
        ' The empty To address is refused. The +1 checks below show this attempt neither wrote a
        ' mail nor counted.
        Assert.Contains("please enter valid e-mail addresses", c.Html)
        c.Submit(prefix & "btnSendEmail", New Dictionary(Of String, String) From {{prefix & "tbFromAddress", "reader@localhost"}, {prefix & "tbToAddress", "friend@localhost"}, {prefix & "tbMessage", "Look"}})
        Assert.Contains("Your e-mail has been sent.", c.Html)
        Assert.Equal(before + 1, Directory.GetFiles(mail, "*.eml").Length)
        Assert.Equal(emails + 1, Int("SELECT NumberOfEmails FROM PF_Publish_Article WHERE ArticleID = 2"))
    End Sub

    <Fact>
    Public Sub Recommend_CountsOneMore_PrintShowsTheArticle()
        Dim count As Integer = Int("SELECT IFNULL(NumberOfRecommendations, 0) FROM PF_Publish_Article WHERE ArticleID = 3")
        Dim c As New SiteClient()
        ' This request reaches RecommendArticleHandlerPage, which adds one to the article's
        ' counter.
        c.Get("/DesktopModules/RalroRioPublish/ArticleDetail/Controls/RecommendArticleHandler.aspx?ArticleID=3")
        Assert.Equal(count + 1, Int("SELECT NumberOfRecommendations FROM PF_Publish_Article WHERE ArticleID = 3"))
        ' siteID=0 picks portal 0 for the print page, which writes the encoded title inside h1.
        Assert.Contains("<h1>Museum night returns</h1>", c.Get("/DesktopModules/RalroRioPublish/ArticleDetail/ArticleDetailPrint.aspx?ArticleID=3&siteID=0"))
        Assert.Equal("text/html; charset=utf-8", c.Headers("Content-Type"))
    End Sub

    <Fact>
    Public Sub Install_WroteTheModuleRecordsTheScheduleAndTheTestDataOnce()
        Assert.Equal(10, Int("SELECT COUNT(*) FROM RalroRio_Module WHERE PortalID = 0"))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM RalroRio_Module WHERE IsLicensed"))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM Schedule WHERE TypeFullName LIKE 'RalroRio.DNN.Modules.Publishing.SocialNetworking%'"))
        Assert.Equal(5, Int("SELECT COUNT(*) FROM PF_Publish_Article WHERE PortalID = 0"))
        ' a second upgrade, as the host calls it, keeps one schedule, one set of records and the articles
        Dim c As SiteClient = HostPage()
        ' This triggers the package's upgrade through the postback link next to its name on the
        ' host page.
        c.Submit(LinkAfter(c.Html, "RalroRio_Publish 01.00.00"), asButton:=False)
        Assert.Contains("Upgraded RalroRio_Publish: Success", c.Html)
        ' The counts must equal those before the upgrade, so running the install steps again adds
        ' no duplicates.
        Assert.Equal(1, Int("SELECT COUNT(*) FROM Schedule WHERE TypeFullName LIKE 'RalroRio.DNN.Modules.Publishing.SocialNetworking%'"))
        Assert.Equal(10, Int("SELECT COUNT(*) FROM RalroRio_Module WHERE PortalID = 0"))
        Assert.Equal(5, Int("SELECT COUNT(*) FROM PF_Publish_Article WHERE PortalID = 0"))
    End Sub

    <Fact>
    Public Sub Search_IndexesOneItemPerArticleForTheDetailModule()
        Dim c As SiteClient = HostPage()
        c.Submit("cmdIndex")
        ' The first module on the details tab is the one the search items belong to.
        Dim detailModule As Integer = Int("SELECT tm.ModuleID FROM TabModules tm WHERE tm.TabID = @p0 LIMIT 1", DetailsTab)
        ' One item per article, five in all, each identified by an "ArticleID=" Guid.
        Assert.Equal(5, Int("SELECT COUNT(*) FROM SearchItem WHERE ModuleId = @p0 AND Guid LIKE 'ArticleID=%'", detailModule))
    End Sub

    <Fact>
    Public Sub HostExportAndImport_CarryTheListSettingsOver()
        Dim landing As Integer = Int("SELECT tm.ModuleID FROM TabModules tm JOIN Tabs t ON t.TabID = tm.TabID WHERE t.TabName = 'Landing Page' ORDER BY tm.ModuleID LIMIT 1")
        Dim target As Integer = SiteClient.PageOf("PF-List")(1)
        ' An "&" in the value checks that export and import carry escaped XML text back unchanged.
        SiteClient.Sql("UPDATE ModuleSettings SET SettingValue = 'Read more & comment' WHERE ModuleID = @p0 AND SettingName = 'ReadFullArticleText'", landing)
        Try
            Dim c As SiteClient = HostPage()
            c.Submit("cmdExport", New Dictionary(Of String, String) From {{"ddlModules", landing.ToString()}})
            ' The exported XML is shown on the page HTML-encoded, hence the &lt; and &gt;.
            Assert.Contains("&lt;OrderBy&gt;PublishDate&lt;/OrderBy&gt;", c.Html)
            c.Submit("cmdImport", New Dictionary(Of String, String) From {{"ddlModules", target.ToString()}})
            Assert.Contains("Imported.", c.Html)
            Assert.Equal("PublishDate", SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'OrderBy'", target))
            ' The target must end up with exactly as many settings as the source.
            Assert.Equal(Int("SELECT COUNT(*) FROM ModuleSettings WHERE ModuleID = @p0", landing), Int("SELECT COUNT(*) FROM ModuleSettings WHERE ModuleID = @p0", target))
            Assert.Equal("Read more & comment", SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'ReadFullArticleText'", target))
        Finally
            ' The source's value is restored, and all of the target's settings are removed.
            SiteClient.Sql("UPDATE ModuleSettings SET SettingValue = 'Read more' WHERE ModuleID = @p0 AND SettingName = 'ReadFullArticleText'", landing)
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", target)
        End Try
    End Sub

    <Fact>
    Public Sub SocialTask_PostsThePendingArticlesOnce()
        Dim posts As String = Path.Combine(SiteClient.SiteDir, "social", "posts.log")
        Dim before As Integer = If(File.Exists(posts), File.ReadAllLines(posts).Length, 0)
        ' This is the tweet text stored for articles 1 to 3, the title and the article's detail
        ' address, expected back unchanged.
        Dim tweet As String = "Harbour bridge reopens - " & SiteClient.BaseUrl & "/Default.aspx?tabid=" & DetailsTab & "&ArticleID=1"
        ' what the settings screen (the accounts' tokens) and the article editor (pending posts) store
        SiteClient.Sql("INSERT INTO PF_Publish_GlobalSettings (PortalID, SettingName, SettingValue) VALUES (0, 'FacebookAccessToken', 'fb-token'), (0, 'FacebookUserID', '1001'), (0, 'TwitterAccessToken', 'tw-token'), (0, 'TwitterAccessTokenSecret', 'tw-secret'), (0, 'TwitterApplicationID', 'app'), (0, 'TwitterApplicationSecret', 'app-secret')")
        ' Articles 1 to 3 are marked pending for both networks.
        SiteClient.Sql("UPDATE PF_Publish_Article SET SNFacebookSubmitPending = 1, SNFacebookSubmittedTo = '1001|||fb-token|||PROFILE', SNFacebookSubmitByProfile = 1, SNHost = '127.0.0.1///article-1', SNFacebookText = 'Harbour bridge reopens', SNTwitterSubmitPending = 1, SNTwitterText = @p0 WHERE ArticleID <= 3", tweet)
        ' Article 3's texts are changed so its two posts show whether "&" and "+" survive.
        SiteClient.Sql("UPDATE PF_Publish_Article SET SNFacebookText = 'Museum night & late tours', SNTwitterText = 'Museum night + late tours' WHERE ArticleID = 3")
        Try
            Dim c As SiteClient = HostPage()
            Dim run As String = LinkAfter(c.Html, "SocialNetworking.ScheduleSocialNetworking")
            c.Submit(run, asButton:=False)
            ' Only lines written by this run are kept, skipping what earlier runs logged.
            Dim lines As String() = File.ReadAllLines(posts).Skip(before).ToArray()
            ' Three articles times two networks gives six lines, a Facebook and then a Twitter
            ' line per article.
            Assert.Equal(6, lines.Length)
            ' Lines are tab-separated and the first field is skipped. The last Facebook field
            ' matches the part of SNHost after "///".
            Assert.Equal(New String() {"facebook", "1001", "Harbour bridge reopens", "article-1"}, lines(0).Split(ChrW(9)).Skip(1).ToArray())
            ' Take(3) ignores any Twitter fields after the text.
            Assert.Equal(New String() {"twitter", "tw-token", tweet}, lines(1).Split(ChrW(9)).Skip(1).Take(3).ToArray())
            ' the last article's texts keep their "&" and "+"
            Assert.Equal(New String() {"facebook", "1001", "Museum night & late tours", "article-1"}, lines(4).Split(ChrW(9)).Skip(1).ToArray())
            Assert.Equal(New String() {"twitter", "tw-token", "Museum night + late tours"}, lines(5).Split(ChrW(9)).Skip(1).Take(3).ToArray())
            ' After the run no article may remain pending or unsubmitted on either network.
            Assert.Equal(0, Int("SELECT COUNT(*) FROM PF_Publish_Article WHERE ArticleID <= 3 AND (SNFacebookSubmitPending OR SNTwitterSubmitPending OR NOT SNFacebookSubmitted OR NOT SNTwitterSubmitted)"))
            c.Submit(run, asButton:=False)
            ' A second run finds nothing pending and writes no more lines.
            Assert.Equal(before + 6, File.ReadAllLines(posts).Length)
        Finally
            SiteClient.Sql("DELETE FROM PF_Publish_GlobalSettings WHERE SettingName LIKE 'Facebook%' OR SettingName LIKE 'Twitter%'")
            ' The flags are cleared so the articles are back to not pending and not submitted.
            SiteClient.Sql("UPDATE PF_Publish_Article SET SNFacebookSubmitPending = 0, SNFacebookSubmitted = 0, SNTwitterSubmitPending = 0, SNTwitterSubmitted = 0 WHERE ArticleID <= 3")
        End Try
    End Sub

    <Fact>
    Public Sub XmlExport_ReadsBackUnderNewIds()
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        ' The highest ids before the import mark which rows are new and are the bounds for the
        ' cleanup.
        Dim lastArticle As Integer = Int("SELECT MAX(ArticleID) FROM PF_Publish_Article"), lastCategory As Integer = Int("SELECT MAX(CategoryID) FROM PF_Publish_Category")
        Dim lastLink As Integer = Int("SELECT MAX(ID) FROM PF_Publish_ArticleCategory")
        Try
            Dim c As SiteClient = New SiteClient().Login("admin", "admin")
            c.Get("/Default.aspx?tabid=" & page(0) & "&ctl=ImportExport&mid=" & page(1))
            ' The export reports the number of articles it wrote.
            c.Submit("ctr" & page(1) & "$ImportExport$cmdExport")
            Assert.Contains("Article: 5", c.Html)
            Assert.True(File.Exists(Path.Combine(SiteClient.SiteDir, "Portals", "0", "RalroRioPublish.xml")))
            ' The import reads back the file the export just wrote to portal 0's home folder.
            c.Submit("ctr" & page(1) & "$ImportExport$cmdImport")
            Assert.Contains("The XML file was read.", c.Html)
            Assert.Equal(5, Int("SELECT COUNT(*) FROM PF_Publish_Article WHERE ArticleID > @p0", lastArticle))
            Assert.Equal(3, Int("SELECT COUNT(*) FROM PF_Publish_Category WHERE CategoryID > @p0", lastCategory))
            ' the category links of the new articles point at the new categories
            Assert.Equal(5, Int("SELECT COUNT(*) FROM PF_Publish_ArticleCategory WHERE ID > @p0 AND ArticleID > @p1 AND CategoryID > @p2", lastLink, lastArticle, lastCategory))
            Assert.Equal("Marathon draws record field", SiteClient.Sql("SELECT a.Title FROM PF_Publish_ArticleCategory x JOIN PF_Publish_Article a ON a.ArticleID = x.ArticleID JOIN PF_Publish_Category k ON k.CategoryID = x.CategoryID WHERE x.ID > @p0 AND k.CategoryName = 'Sports'", lastLink))
        Finally
            ' Links are removed before the articles and categories they point at.
            SiteClient.Sql("DELETE FROM PF_Publish_ArticleCategory WHERE ID > @p0", lastLink)
            SiteClient.Sql("DELETE FROM PF_Publish_Article WHERE ArticleID > @p0", lastArticle)
            SiteClient.Sql("DELETE FROM PF_Publish_Category WHERE CategoryID > @p0", lastCategory)
        End Try
    End Sub
End Class
