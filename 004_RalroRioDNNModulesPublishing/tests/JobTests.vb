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
        Return Regex.Matches(html, "<h3 class=""pf_title""><a[^>]*>([^<]*)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Private Shared ReadOnly DetailsTab As Integer = Int("SELECT TabID FROM Tabs WHERE TabName = 'Details Page'")

    <Fact>
    Public Sub List_ShowsTheImportedArticles_ATagLinkNarrowsThem()
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        Dim c As New SiteClient()
        Dim html As String = c.Get("/Default.aspx?tabid=" & page(0))
        Assert.Equal(5, Titles(html).Count)
        Dim tagLink As String = Regex.Match(html, "href=""([^""]*pftagid=\d+)"">city<").Groups(1).Value
        Dim tagged As List(Of String) = Titles(c.Get(System.Web.HttpUtility.HtmlDecode(tagLink)))
        Assert.Equal(New String() {"Harbour bridge reopens", "Council approves new park"}.OrderBy(Function(t) t), tagged.OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub List_PagesThroughTheArticles()
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, 'ArticlesPerPage', '2')", page(1))
        Try
            Dim c As New SiteClient()
            Dim first As List(Of String) = Titles(c.Get("/Default.aspx?tabid=" & page(0)))
            Assert.Equal(2, first.Count)
            Assert.Contains("CurrentPage=3", c.Html)
            Dim last As List(Of String) = Titles(c.Get("/Default.aspx?tabid=" & page(0) & "&CurrentPage=3"))
            Assert.Equal(1, last.Count)
            Assert.DoesNotContain(last(0), first)
        Finally
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'ArticlesPerPage'", page(1))
        End Try
    End Sub

    <Fact>
    Public Sub EmailAFriend_WritesTheMailAndCountsIt_AMissingAddressIsRefused()
        Dim mail As String = Path.Combine(SiteClient.SiteDir, "mail")
        Dim before As Integer = If(Directory.Exists(mail), Directory.GetFiles(mail, "*.eml").Length, 0)
        Dim emails As Integer = Int("SELECT IFNULL(NumberOfEmails, 0) FROM PF_Publish_Article WHERE ArticleID = 2")
        Dim c As New SiteClient()
        c.Get("/Default.aspx?tabid=" & DetailsTab & "&ArticleID=2")
        Dim prefix As String = Regex.Match(c.Html, "name=""([^""]*\$)tbToAddress""").Groups(1).Value
        c.Submit(prefix & "btnSendEmail", New Dictionary(Of String, String) From {{prefix & "tbFromAddress", "reader@localhost"}, {prefix & "tbToAddress", ""}, {prefix & "tbMessage", "Look"}})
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
        c.Get("/DesktopModules/RalroRioPublish/ArticleDetail/Controls/RecommendArticleHandler.aspx?ArticleID=3")
        Assert.Equal(count + 1, Int("SELECT NumberOfRecommendations FROM PF_Publish_Article WHERE ArticleID = 3"))
        Assert.Contains("<h1>Museum night returns</h1>", c.Get("/DesktopModules/RalroRioPublish/ArticleDetail/ArticleDetailPrint.aspx?ArticleID=3&siteID=0"))
    End Sub

    <Fact>
    Public Sub Install_WroteTheModuleRecordsTheScheduleAndTheTestDataOnce()
        Assert.Equal(10, Int("SELECT COUNT(*) FROM RalroRio_Module WHERE PortalID = 0"))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM RalroRio_Module WHERE IsLicensed"))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM Schedule WHERE TypeFullName LIKE 'RalroRio.DNN.Modules.Publishing.SocialNetworking%'"))
        Assert.Equal(5, Int("SELECT COUNT(*) FROM PF_Publish_Article WHERE PortalID = 0"))
    End Sub

    <Fact>
    Public Sub Search_IndexesOneItemPerArticleForTheDetailModule()
        Dim c As SiteClient = New SiteClient().Login("host", "host")
        c.Get("/Host.aspx")
        c.Submit("cmdIndex")
        Dim detailModule As Integer = Int("SELECT tm.ModuleID FROM TabModules tm WHERE tm.TabID = @p0 LIMIT 1", DetailsTab)
        Assert.Equal(5, Int("SELECT COUNT(*) FROM SearchItem WHERE ModuleId = @p0 AND Guid LIKE 'ArticleID=%'", detailModule))
    End Sub
End Class
