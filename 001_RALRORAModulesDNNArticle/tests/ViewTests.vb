Imports System.Text.RegularExpressions
Imports System.Xml
Imports DnnSite.Tests
Imports Xunit

''' <summary>Jobs 2 and 3: the article list with its feed, and the detail view.</summary>
Public Class ViewTests
    Private Shared Function ListUrl(ByVal category As Integer) As String
        Return "/Default.aspx?tabid=" & List(0) & "&smid=" & List(1) & "&ArticleCategory=" & category
    End Function

    <Fact>
    Public Sub List_ShowsArticlesThroughTheTemplatePagedByCategoryWithViewRightsAndFeed()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim catA As String = Unique("Listed"), catB As String = Unique("Other")
        Dim a As Integer = NewCategory(catA), b As Integer = NewCategory(catB)
        Dim titles As New List(Of String)
        For i As Integer = 1 To 3
            titles.Add(Unique("Visible" & i))
            AddArticle(host, titles(i - 1), {catA})
        Next
        Dim hidden As String = Unique("Hidden"), other As String = Unique("Elsewhere")
        Dim hiddenId As Integer = AddArticle(host, hidden, {catA})
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET ViewRoles = 'Administrators;' WHERE ItemID = @p0", hiddenId)
        ' articles of the same minute tie on the list's order; distinct view orders split them into the same pages on every request
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET ViewOrder = ItemID WHERE ItemID IN (SELECT ArticleID FROM RALRORA_DNNArticleAssignedCategories WHERE CategoryID = @p0)", a)
        AddArticle(host, other, {catB})
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "template", "<div class=""item"">ITEM[[TITLE]]</div>")
        Setting(List(1), "TemplateTypeSetting", "2")
        Setting(List(1), "PageSize", "2")
        Setting(List(1), "EnablePage", "True")
        Setting(List(1), "CheckPermission", "True")
        Setting(List(1), "ShowALLArticles", "True")
        Try
            Dim visitor As New SiteClient()
            visitor.Get(ListUrl(a))
            Dim page1 As List(Of String) = Items(visitor.Html)
            Assert.Equal(2, page1.Count)
            visitor.Submit(LinkTarget(visitor.Html, "MyPageNav_lnkNext"), Nothing, False)
            Dim page2 As List(Of String) = Items(visitor.Html)
            Assert.Single(page2)
            Assert.Equal(titles.OrderBy(Function(t) t), page1.Concat(page2).OrderBy(Function(t) t))
            host.Get(ListUrl(a))
            Assert.Contains(hidden, String.Join("|", Items(host.Html).Concat(Items(host.Submit(LinkTarget(host.Html, "MyPageNav_lnkNext"), Nothing, False)))))
            ' the category drop-down narrows the list
            visitor.Submit(Prefix(List(1), "DNNArticle") & "cboCategory", New Dictionary(Of String, String) From {{Prefix(List(1), "DNNArticle") & "cboCategory", b.ToString}}, False)
            Assert.Equal({other}, Items(visitor.Html))
            ' the feed: RSS 2.0 of the newest articles, without the one the visitor may not view
            visitor.Get("/DesktopModules/DNNArticle/DNNArticleRSS.aspx?portalid=0&moduleid=" & List(1) & "&tabid=" & List(0) & "&categoryid=" & a & "&cp=True")
            Dim feed As New XmlDocument()
            feed.LoadXml(visitor.Html)
            Assert.Equal("2.0", feed.DocumentElement.GetAttribute("version"))
            Dim feedTitles As List(Of String) = feed.SelectNodes("/rss/channel/item/title").Cast(Of XmlNode)().Select(Function(n) n.InnerText).ToList()
            Assert.Equal(titles.OrderBy(Function(t) t), feedTitles.OrderBy(Function(t) t))
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    Private Shared Function Items(ByVal html As String) As List(Of String)
        Return Regex.Matches(html, "ITEM\[([^\]]*)\]").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    <Fact>
    Public Sub Detail_ShowsTheArticleThroughTheDetailTemplateCountsClicksAndTitlesThePage()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Detail")
        NewCategory(cat)
        Dim older As String = Unique("Older"), main As String = Unique("Main"), newer As String = Unique("Newer")
        Dim olderId As Integer = AddArticle(host, older, {cat}, New Dictionary(Of String, String) From {{"txtPublishDate", "1/1/2024"}, {"txtPublishTime", "10:00"}})
        Dim id As Integer = AddArticle(host, main, {cat}, New Dictionary(Of String, String) From {{"txtPublishDate", "1/2/2024"}, {"txtPublishTime", "10:00"}})
        AddArticle(host, newer, {cat}, New Dictionary(Of String, String) From {{"txtPublishDate", "1/3/2024"}, {"txtPublishTime", "10:00"}})
        SiteClient.Sql("CALL RALRORA_AddDNNArticlePage(@p0, '<p>Second page text</p>', 1, 'Part two')", id)
        SiteClient.Sql("CALL RALRORA_AddDNNArticleFile(@p0, 'notes.txt', 'Reading notes', 1, NULL)", id)
        SiteClient.Sql("CALL RALRORA_AddRelatedDNNArticle(@p0, @p1)", id, olderId)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET ExtraFields = '<ArrayOfExtraFieldInfo><ExtraFieldInfo><Type>TextBox</Type><MyTextBox><Tag>Mood</Tag><Title>Mood</Title><Text>cheerful</Text></MyTextBox></ExtraFieldInfo></ArrayOfExtraFieldInfo>' WHERE ItemID = @p0", id)
        Setting(List(1), "ViewTemplate", "<h2>VIEW[[TITLE]]</h2>[PRINTICON]<div>[PAGECONTENT]</div>[MOOD]" &
            "[PREVARTICLE:0,PublishDate DESC]PREV[[TITLE]][/PREVARTICLE][NEXTARTICLE:0,PublishDate DESC]NEXT[[TITLE]][/NEXTARTICLE]<div>[ATTACHMENT]</div><div>[RELATEDARTICLES]</div>")
        Setting(List(1), "ViewTemplateTypeSetting", "2")
        Setting(List(1), "PaginationTemplate", "")
        Setting(Detail(1), "ViewArticleType", "0")
        Try
            ' a visitor's views count once a session
            Dim visitor As New SiteClient()
            visitor.Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            Assert.Contains("VIEW[" & main & "]", visitor.Html)
            visitor.Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            Assert.Equal(1, CInt(SiteClient.Sql("SELECT Clicks FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            ' the detail template's parts, shown to one who may see the attachments
            host.Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            Assert.Matches("<title>\s*" & Regex.Escape(main), host.Html)
            Assert.Contains("Second page text", host.Html)
            Assert.Contains("cheerful", host.Html)
            Assert.Contains("dnnprintmode=true", host.Html)
            Assert.Contains("Reading notes", host.Html)
            Assert.Contains(older, Regex.Replace(host.Html, "(PREV|NEXT)\[[^\]]*\]", ""))
            Assert.Contains("PREV[" & newer & "]", host.Html)
            Assert.Contains("NEXT[" & older & "]", host.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub DetailSettings_ChooseThePassedInTheNewestOrAFixedArticle()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Choice")
        NewCategory(cat)
        Dim fixedTitle As String = Unique("Fixed"), newest As String = Unique("Newest")
        Dim fixedId As Integer = AddArticle(host, fixedTitle, {cat}, New Dictionary(Of String, String) From {{"txtPublishDate", "1/1/2020"}})
        Dim newestId As Integer = AddArticle(host, newest, {cat})
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET PublishDate = NOW() - INTERVAL 2 SECOND WHERE ItemID <> @p0 AND PublishDate >= NOW() - INTERVAL 2 SECOND", newestId)
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET PublishDate = NOW() - INTERVAL 1 SECOND WHERE ItemID = @p0", newestId)
        Dim p As String = "ModuleSettings$"
        Dim settingsUrl As String = "/Default.aspx?tabid=" & Detail(0) & "&ctl=Module&ModuleId=" & Detail(1)
        Dim detailUrl As String = "/Default.aspx?tabid=" & Detail(0)
        Try
            ' the newest article of the module chosen as source
            host.Get(settingsUrl)
            host.Submit(p & "cboType", New Dictionary(Of String, String) From {{p & "cboType", "2"}}, False)
            host.Submit("cmdUpdate", New Dictionary(Of String, String) From {{p & "ctlSource$cboModule", List(1).ToString}}, False)
            Assert.Equal("2", CStr(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'ViewArticleType'", Detail(1))))
            Dim visitor As New SiteClient()
            Assert.Contains(newest, visitor.Get(detailUrl))
            ' a fixed article
            host.Get(settingsUrl)
            host.Submit(p & "cboType", New Dictionary(Of String, String) From {{p & "cboType", "1"}}, False)
            host.Submit(p & "cboModule", New Dictionary(Of String, String) From {{p & "cboModule", List(1).ToString}}, False)
            host.Submit("cmdUpdate", New Dictionary(Of String, String) From {{p & "lstArticles", fixedId.ToString}}, False)
            Assert.Contains(fixedTitle, visitor.Get(detailUrl))
            Assert.DoesNotContain(newest, visitor.Html)
            ' the article passed in, and nothing without one
            host.Get(settingsUrl)
            host.Submit(p & "cboType", New Dictionary(Of String, String) From {{p & "cboType", "0"}}, False)
            host.Submit("cmdUpdate", New Dictionary(Of String, String) From {{p & "chkKeepPassInID", Nothing}}, False)
            Assert.Contains(newest, visitor.Get(detailUrl & "&ArticleID=" & ArticleId(newest)))
            Assert.DoesNotContain(fixedTitle, visitor.Get(detailUrl))
        Finally
            Setting(Detail(1), "ViewArticleType", "0")
        End Try
    End Sub
End Class
