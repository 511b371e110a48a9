Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports DnnSite.Tests
Imports Xunit

''' <summary>Jobs 4 to 7: the category tree, the module settings, the comment and rating widgets, and the handlers.</summary>
Public Class WidgetTests
    ''' <summary>
    ''' Collects the text of each title link whose h3 carries exactly the class DNNArticleTitle,
    ''' HTML-decoded so it compares equal to the raw titles given to AddArticle.
    ''' </summary>
    Private Shared Function Titles(ByVal html As String) As List(Of String)
        Return Regex.Matches(html, "<h3 class=""DNNArticleTitle""><a[^>]*>([^<]*)</a>").Cast(Of Match)().Select(Function(m) HttpUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    ''' <summary>
    ''' Builds two categories with one article each, links the tree module to the list module
    ''' through its settings form, puts the tree on the list page, and expects a click on the second
    ''' category's node to leave only that category's article.
    ''' </summary>
    <Fact>
    Public Sub CategoryTree_ListsTheModulesCategoriesAndAClickFiltersTheList()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim catA As String = Unique("Trees"), catB As String = Unique("Rivers")
        NewCategory(catA) : NewCategory(catB)
        Dim inA As String = Unique("Oak"), inB As String = Unique("Nile")
        AddArticle(host, inA, {catA})
        AddArticle(host, inB, {catB})
        ' its settings: the article module it shows, talking to it on the same page
        Dim p As String = "ModuleSettings$"
        ' The tree module is Tree(1) on tab Tree(0); its settings form is opened here and posted
        ' back by the Submit below with fields carrying the ModuleSettings$ prefix.
        host.Get("/Default.aspx?tabid=" & Tree(0) & "&ctl=Module&ModuleId=" & Tree(1))
        host.Submit("cmdUpdate", New Dictionary(Of String, String) From {{p & "cboModules", List(1).ToString}, {p & "chkEnableIMC", "on"}}, False)
        Assert.Equal(List(1).ToString, CStr(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'SelectedModule'", Tree(1))))
        ' A checked box posted as "on" is stored as the text "True".
        Assert.Equal("True", CStr(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'EnableIMC'", Tree(1))))
        ' Places the tree module on the list page, List(0), by a direct row in TabModules; the
        ' Finally deletes exactly this row.
        SiteClient.Sql("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@p0, @p1, 'Categories', 'ContentPane', 0)", List(0), Tree(1))
        ' Taken before any setting below changes and handed back in the Finally, so the module's
        ' settings return even when an assertion fails.
        Dim saved As List(Of String()) = SaveSettings(List(1))
        ' Without a template the list renders the h3 title markup that Titles parses;
        ' ShowALLArticles and a page size of 100 keep both new articles on the first page next to
        ' articles other tests leave behind.
        ClearSetting(List(1), "template")
        Setting(List(1), "ShowALLArticles", "True")
        Setting(List(1), "PageSize", "100")
        Try
            Dim visitor As New SiteClient()
            visitor.Get("/Default.aspx?tabid=" & List(0))
            Assert.Contains(inA, Titles(visitor.Html))
            Assert.Contains(inB, Titles(visitor.Html))
            ' Group 1 is the postback target ending in tvCategory and group 2 its argument; &#39;
            ' is the encoded quote of the rendered link, "\.*" skips leading dots before the node
            ' text, and Regex.Escape guards the generated category name.
            Dim node As Match = Regex.Match(visitor.Html, "__doPostBack\(&#39;([^&]*tvCategory)&#39;,&#39;([^&]*)&#39;\)"">\.*" & Regex.Escape(catB) & "<")
            Assert.True(node.Success)
            ' The argument was read from encoded markup, so it is decoded before being posted.
            PostBack(visitor, node.Groups(1).Value, HttpUtility.HtmlDecode(node.Groups(2).Value))
            ' Equality of the sequences: exactly one title remains, the article of catB.
            Assert.Equal({inB}, Titles(visitor.Html))
        Finally
            SiteClient.Sql("DELETE FROM TabModules WHERE TabID = @p0 AND ModuleID = @p1", List(0), Tree(1))
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub ModuleSettings_TemplatesPagingAndSwitchesChangeTheListAndDetail()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Configured")
        Dim catId As Integer = NewCategory(cat)
        Dim first As String = Unique("Alpha"), second As String = Unique("Beta")
        Dim id As Integer = AddArticle(host, first, {cat})
        AddArticle(host, second, {cat})
        Dim p As String = "ModuleSettings$"
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Try
            host.UserAgent = "Mozilla/5.0"
            host.Get("/Default.aspx?tabid=" & List(0) & "&ctl=Module&ModuleId=" & List(1))
            ' a browser posts only what the e-mail validators take: the shown sender, a list of approvers, one address
            For Each f As KeyValuePair(Of String, String) In New Dictionary(Of String, String) From {{"RegularExpressionValidator2", "admin@localhost"}, {"RegularExpressionValidator1", "editor@localhost; chief@localhost"}, {"valCommentEmailAddress", "moderator@localhost"}}
                ' For each validator, reads its client-side expression from the page script, turns
                ' the script's "\\" into "\", and requires the match to be the whole sample; so
                ' "editor@localhost; chief@localhost" must pass as one value, a
                ' semicolon-separated list.
                Assert.Equal(f.Value, Regex.Match(f.Value, Regex.Match(host.Html, f.Key & "\.validationexpression = ""(.*)"";").Groups(1).Value.Replace("\\", "\")).Value)
            Next
            ' chkEnableComment posted as Nothing leaves comments off, which the detail page checks
            ' through the missing btnComment; cboTabs makes Detail(0) the page articles open on.
            host.Submit("cmdUpdate", New Dictionary(Of String, String) From {
                {p & "ctlTemplateSelector$txtTemplate", "<p>LISTED:[TITLE]</p>"}, {p & "txtPageSize", "1"}, {p & "chkEnablePage", "on"},
                {p & "ctlViewTemplateSelector$txtTemplate", "<p>SHOWN:[TITLE]</p>[CTLCOMMENT]"}, {p & "cboTabs", Detail(0).ToString},
                {p & "chkEnableComment", Nothing}, {p & "chkEmailAlert", "on"}}, False)
            Assert.Equal("1", CStr(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'PageSize'", List(1))))
            ' the editor reads the saved template article id as a number
            Assert.DoesNotContain("A critical error", host.Get(EditUrl()))
            Dim visitor As New SiteClient()
            ' smid and ArticleCategory narrow the list to the two new articles; with a page size
            ' of 1 exactly one LISTED: row shows and a next-page link appears.
            visitor.Get("/Default.aspx?tabid=" & List(0) & "&smid=" & List(1) & "&ArticleCategory=" & catId)
            Assert.Single(Regex.Matches(visitor.Html, "LISTED:"))
            Assert.Contains("MyPageNav_lnkNext", visitor.Html)
            visitor.Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            ' The detail page renders through the view template, so the first article's title
            ' follows SHOWN:.
            Assert.Contains("SHOWN:" & first, visitor.Html)
            Assert.DoesNotContain("btnComment", visitor.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub Comments_AnonymousCommentIsPostedOnceListedAndMailed_EmptyIsRefused_RatingChangesTheAverage()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Discussed")
        NewCategory(cat)
        Dim title As String = Unique("Debate")
        Dim id As Integer = AddArticle(host, title, {cat})
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "AutoApproveComment", "True")
        Setting(List(1), "AllowMultiComment", "False")
        Setting(List(1), "CommentEmailAddress", "moderator@localhost")
        Setting(List(1), "ViewTemplate", "<p>[TITLE]</p>[CTLRATING][CTLCOMMENT]")
        Setting(List(1), "ViewTemplateTypeSetting", "2")
        ' Taken before any post, so MailSince sees only mail this test causes.
        Dim started As DateTime = DateTime.UtcNow
        Dim url As String = "/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id
        Try
            Dim visitor As New SiteClient()
            visitor.Get(url)
            ' The prefix up to and including the last "$" before txtComment; every field and
            ' button name of the comment form is built from it.
            Dim c As String = Regex.Match(visitor.Html, "name=""([^""]*\$)txtComment""").Groups(1).Value
            ' The captcha code is read from the page itself and must be read again after each
            ' postback, as the second post does.
            Dim code As String = Regex.Match(visitor.Html, "dnnCaptchaCode"">(\d+)<").Groups(1).Value
            Dim captcha As String = Regex.Match(visitor.Html, "name=""([^""]*CaptchaControl1)""").Groups(1).Value
            ' an empty comment is refused
            visitor.Submit(c & "btnComment", New Dictionary(Of String, String) From {{c & "txtYourName", "Ann"}, {c & "txtTitle", "Hello"}, {c & "txtComment", ""}, {captcha, code}})
            Assert.Contains("Please enter a comment.", visitor.Html)
            ' COUNT(*) is compared as a Long, so both sides go through CLng and 0L.
            Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleComment WHERE DNNArticleID = @p0", id)))
            ' a comment with name and e-mail
            code = Regex.Match(visitor.Html, "dnnCaptchaCode"">(\d+)<").Groups(1).Value
            visitor.Submit(c & "btnComment", New Dictionary(Of String, String) From {{c & "txtYourName", "Ann"}, {c & "txtEmail", "ann@localhost"}, {c & "txtTitle", "Hello"}, {c & "txtComment", "Well written"}, {captcha, code}})
            Assert.Contains("Thank you for your comment.", visitor.Html)
            Assert.Equal(1L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleComment WHERE DNNArticleID = @p0 AND Email = 'ann@localhost'", id)))
            Assert.Contains(MailSince(started), Function(m) m.Contains("To: moderator@localhost") AndAlso m.Contains("Well written"))
            visitor.Get(url)
            Assert.Contains("Well written", visitor.Html)
            ' With AllowMultiComment False, a visitor who has commented no longer gets the comment
            ' button.
            Assert.DoesNotContain(c & "btnComment", visitor.Html)
            ' the rating widget: a vote changes the average shown
            Assert.Contains("/images/0.gif", visitor.Html)
            ' Opens the rating panel by posting to cmdRating; the submit button and the rating
            ' list share its prefix, so their names come from replacing that suffix.
            Dim r As String = Regex.Match(visitor.Html, "href=""javascript:__doPostBack\(&#39;([^&]*cmdRating)&#39;").Groups(1).Value
            visitor.Submit(r, Nothing, False)
            visitor.Submit(r.Replace("cmdRating", "cmdSubmit"), New Dictionary(Of String, String) From {{r.Replace("cmdRating", "Ratings"), "4"}}, False)
            ' One vote of 4 makes VoteTotal 4, and the shown average switches from 0.gif to 4.gif.
            Assert.Equal(4, CInt(SiteClient.Sql("SELECT VoteTotal FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            Assert.Contains("/images/4.gif", visitor.Get(url))
            ' an editor's comment is shown at once, also without auto-approval, and the message says so
            Setting(List(1), "AutoApproveComment", "False")
            host.Get(url)
            host.Submit(c & "btnComment", New Dictionary(Of String, String) From {{c & "txtTitle", "Reply"}, {c & "txtComment", "Thanks"}})
            Assert.Contains("Thank you for your comment.", host.Html)
            Assert.DoesNotContain("once it is approved", host.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub Handlers_TagSuggestionsCssAndThumbnails()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Tagged")
        NewCategory(cat)
        ' "zebra" plus six hex characters, so the seven-character prefix used below is "zebra" and
        ' two of them.
        Dim tag As String = "zebra" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "TagEnter", "2")
        AddArticle(host, Unique("Striped"), {cat}, New Dictionary(Of String, String) From {{"ats$inputtxt", tag & ",lion"}})
        ' tag suggestions as JSON, leaving out the tags already typed
        Dim json As String = host.Get("/DesktopModules/DNNArticle/GetTagData.ashx?moduleid=" & List(1) & "&st=,&value=" & HttpUtility.UrlEncode("lion," & tag.Substring(0, 7)))
        ' Restored before the assertions, since no Finally would run after a failing one.
        RestoreSettings(List(1), saved)
        ' Anchored, so the reply holds exactly one suggestion: the new tag with a numeric value.
        Assert.Matches("^\[\{""value"":""\d+"",""display"":""" & tag & """\}\]$", json)
        ' the module's CSS with its id
        Dim css As String = host.Get("/DesktopModules/DNNArticle/GetCSS.ashx?CP=" & HttpUtility.UrlEncode("~/DesktopModules/DNNArticle/TemplateCSS/DefaultCSS.css") & "&smid=" & List(1))
        Assert.Contains("#ctr" & List(1) & "_ContentPane", css)
        ' The [MODULEID] placeholder is replaced by the smid, 123 giving "#ctr123_ContentPane".
        Assert.DoesNotContain("[MODULEID]", css)
        ' a thumbnail of the asked size
        Using bmp As New Bitmap(40, 20)
            bmp.Save(Path.Combine(SiteClient.SiteDir, "Portals/0/thumbsource.png"), Imaging.ImageFormat.Png)
        End Using
        host.Get("/DesktopModules/DNNArticle/ThumbnailImage.aspx?FileName=" & HttpUtility.UrlEncode("~/Portals/0/thumbsource.png") & "&width=20&height=10")
        Assert.Equal("image/jpeg", host.Headers("Content-Type"))
        Using img As Image = Image.FromStream(New MemoryStream(host.Body))
            Assert.Equal(20, img.Width)
            Assert.Equal(10, img.Height)
        End Using
        ' never larger than its source
        host.Get("/DesktopModules/DNNArticle/ThumbnailImage.aspx?FileName=" & HttpUtility.UrlEncode("~/Portals/0/thumbsource.png") & "&width=400")
        Using img As Image = Image.FromStream(New MemoryStream(host.Body))
            Assert.Equal(40, img.Width)
        End Using
    End Sub
End Class
