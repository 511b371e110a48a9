Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

''' <summary>The rules the publishing jobs rest on, through the running site.</summary>
Public Class RuleTests
    ''' <summary>
    ''' Returns the alt text of each img whose id contains imgTopImage, in page order; it matches
    ''' only when the attributes come in the order src, id, alt, each in double quotes.
    ''' </summary>
    Private Shared Function Alts(html As String) As String()
        Return Regex.Matches(html, "<img src=""[^""]*"" id=""[^""]*imgTopImage[^""]*"" alt=""([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub ArticleTags_ChangeOnlyForUsersInTheEditorRoles()
        ' Looks up the details page and its first module, then builds the address of that module's
        ' Tags control for article 2.
        Dim detailsTab As Integer = Convert.ToInt32(SiteClient.Sql("SELECT TabID FROM Tabs WHERE TabName = 'Details Page'"))
        Dim detailModule As Integer = Convert.ToInt32(SiteClient.Sql("SELECT ModuleID FROM TabModules WHERE TabID = @p0 LIMIT 1", detailsTab))
        Dim tags As String = "/Default.aspx?tabid=" & detailsTab & "&ctl=Tags&mid=" & detailModule & "&ArticleID=2"
        Dim city As String = SiteClient.Sql("SELECT TagID FROM PF_Publish_Tag WHERE Name = 'city'").ToString()
        ' A function rather than a value, so each call counts article 2's links to the city tag
        ' again after a postback has run.
        Dim links As Func(Of Integer) = Function() Convert.ToInt32(SiteClient.Sql("SELECT COUNT(*) FROM PF_Publish_ArticleTag WHERE ArticleID = 2 AND TagID = @p0", city))
        ' Before any editor-role setting exists, this user sees no Tags link, and an add postback
        ' is refused with the message and adds no row.
        Dim c As SiteClient = New SiteClient().Login("user", "user")
        Assert.DoesNotContain("ctl=Tags", c.Get("/Default.aspx?tabid=" & detailsTab & "&ArticleID=2"))
        c.Get(tags)
        c.Submit("ctr" & detailModule & "$ArticleTags$cmdAdd", New Dictionary(Of String, String) From {{"ctr" & detailModule & "$ArticleTags$lstAvailable", city}})
        Assert.Contains("You may not change the tags of this article.", c.Html)
        Assert.Equal(0, links())
        ' The delete before the insert leaves exactly one RoleIDsEditor row; with it naming
        ' Subscribers, the same user then gets the link and can add and remove the tag.
        SiteClient.Sql("DELETE FROM PF_Publish_GlobalSettings WHERE PortalID = 0 AND SettingName = 'RoleIDsEditor'")
        SiteClient.Sql("INSERT INTO PF_Publish_GlobalSettings (PortalID, SettingName, SettingValue) VALUES (0, 'RoleIDsEditor', 'Subscribers')")
        Try
            Assert.Contains("ctl=Tags", c.Get("/Default.aspx?tabid=" & detailsTab & "&ArticleID=2"))
            c.Get(tags)
            c.Submit("ctr" & detailModule & "$ArticleTags$cmdAdd", New Dictionary(Of String, String) From {{"ctr" & detailModule & "$ArticleTags$lstAvailable", city}})
            Assert.Equal(1, links())
            c.Submit("ctr" & detailModule & "$ArticleTags$cmdRemove", New Dictionary(Of String, String) From {{"ctr" & detailModule & "$ArticleTags$lstAssigned", city}})
            Assert.Equal(0, links())
        Finally
            ' Runs even when an assertion fails, removing the setting and any leftover link so
            ' later tests see the site as before.
            SiteClient.Sql("DELETE FROM PF_Publish_GlobalSettings WHERE PortalID = 0 AND SettingName = 'RoleIDsEditor'")
            SiteClient.Sql("DELETE FROM PF_Publish_ArticleTag WHERE ArticleID = 2 AND TagID = @p0", city)
        End Try
    End Sub

    <Fact>
    Public Sub ASlideshowOfSeveralLists_ReadsEachListsSettingsUnderItsSuffix()
        ' PageOf gives {tabid, moduleid}: the settings are written against the module (index 1),
        ' and the page is fetched by its tab (index 0).
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        ' Two slides, 21 and 22, each with its category filter stored under its own suffix; the
        ' expected alts depend on the seeded articles' categories and on the order in which the
        ' slides render.
        SiteClient.Sql("INSERT INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, 'ListTemplate', 'Slideshow.ascx'), (@p0, 'SlideType', 'Multiple'), (@p0, 'SlideMultipleSlides', '21,22'), " &
                       "(@p0, 'FilterByCategory21', 'True'), (@p0, 'CategoryIDs21', '2'), (@p0, 'FilterByCategory22', 'True'), (@p0, 'CategoryIDs22', '1')", page(1))
        Try
            Assert.Equal(New String() {"Marathon draws record field", "Harbour bridge reopens", "Council approves new park"}, Alts(New SiteClient().Get("/Default.aspx?tabid=" & page(0))))
        Finally
            ' Deletes every setting of that module, not just the ones inserted above.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", page(1))
        End Try
    End Sub

    <Fact>
    Public Sub ADateLink_ListsTheArticlesOfItsMonth()
        Dim page As Integer() = SiteClient.PageOf("PF-List")
        ' pfdateid 202403 reads as year 2024, month 03.
        Dim html As String = New SiteClient().Get("/Default.aspx?tabid=" & page(0) & "&pfdateid=202403")
        ' Titles are the link texts inside h3 pf_title headings, and exactly one article is
        ' expected for that month.
        Assert.Equal(New String() {"Museum night returns"}, Regex.Matches(html, "<h3 class=""pf_title""><a[^>]*>([^<]*)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray())
    End Sub
End Class
