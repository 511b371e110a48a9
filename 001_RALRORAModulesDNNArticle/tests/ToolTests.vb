Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml
Imports DnnSite.Tests
Imports Xunit

''' <summary>Jobs 7-9 and 12: the template, CSS and import template editors, the announcements import, the feed list, activation and the pages.</summary>
Public Class ToolTests
    Private Shared Function ControlUrl(ByVal key As String) As String
        Return "/Default.aspx?tabid=" & List(0) & "&ctl=" & key & "&mid=" & List(1)
    End Function

    Private Shared Function ListUrl(ByVal category As Integer) As String
        Return "/Default.aspx?tabid=" & List(0) & "&smid=" & List(1) & "&ArticleCategory=" & category
    End Function

    Private Shared Function Fields(ByVal ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    ''' <summary>Selects a file in an editor's list (the list posts back and opens it).</summary>
    Private Shared Sub Pick(ByVal site As SiteClient, ByVal p As String, ByVal name As String)
        site.Submit(p & "ListBox1", Fields(p & "ListBox1", site.OptionValue(p & "ListBox1", name)), False)
    End Sub

    <Fact>
    Public Sub TemplateEditor_AddsEditsClonesAndDeletesATemplateTheListShows()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "TemplateEditor")
        Dim name As String = Unique("Tpl").Replace(" ", "") & ".htm"
        Dim catTitle As String = Unique("Templated")
        Dim cat As Integer = NewCategory(catTitle)
        Dim title As String = Unique("Shown")
        AddArticle(host, title, {catTitle})
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Try
            host.Get(ControlUrl("TemplateEditor"))
            host.Submit(p & "cmdAddNew", Nothing, False)
            host.Submit(p & "cmdUpdate", Fields(p & "txtName", name, p & "txtTemp", "<div>FIRST[[TITLE]]</div>"), False)
            Assert.Contains(">" & name & "<", host.Html)
            Pick(host, p, name)
            Assert.Contains("FIRST[[TITLE]]", host.Html)
            host.Submit(p & "cmdUpdate", Fields(p & "txtTemp", "<div>EDITED[[TITLE]]</div>"), False)
            ' the list shows its articles through the file
            Setting(List(1), "TemplateTypeSetting", "1")
            Setting(List(1), "TemplateFileSetting", name)
            Assert.Contains("EDITED[" & title & "]", New SiteClient().Get(ListUrl(cat)))
            ' a clone is a new file with the same text; delete removes both
            Pick(host, p, name)
            host.Submit(p & "cmdClone", Nothing, False)
            host.Submit(p & "cmdUpdate", Nothing, False)
            Dim folder As String = Path.Combine(SiteClient.SiteDir, "DesktopModules/DNNArticle/Templates")
            Assert.Equal("<div>EDITED[[TITLE]]</div>", File.ReadAllText(Path.Combine(folder, "(New)" & name)))
            Pick(host, p, "(New)" & name)
            host.Submit(p & "cmdDelete", Nothing, False)
            Pick(host, p, name)
            host.Submit(p & "cmdDelete", Nothing, False)
            Assert.DoesNotContain(name & "<", host.Html)
            Assert.False(File.Exists(Path.Combine(folder, name)))
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub CSSEditor_AddsEditsClonesAndDeletesAStyleSheetTheListLinks()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "CSSEditor")
        Dim name As String = Unique("Css").Replace(" ", "") & ".css"
        Dim cat As Integer = NewCategory(Unique("Styled"))
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Try
            host.Get(ControlUrl("CSSEditor"))
            host.Submit(p & "cmdAddNew", Nothing, False)
            Assert.Contains("[MODULEID]", host.Html)
            host.Submit(p & "cmdUpdate", Fields(p & "txtName", name, p & "txtTemplate", "#ctr[MODULEID]_ContentPane .first { color: red; }"), False)
            Pick(host, p, name)
            host.Submit(p & "cmdUpdate", Fields(p & "txtTemplate", "#ctr[MODULEID]_ContentPane .edited { color: blue; }"), False)
            ' the list links the module's style sheet, served with the module's id
            Setting(List(1), "ArticleListCSSFile", name)
            Dim page As String = New SiteClient().Get(ListUrl(cat))
            Dim link As String = HttpUtility.HtmlDecode(Regex.Match(page, "href=""([^""]*GetCSS\.ashx[^""]*" & Regex.Escape(HttpUtility.UrlEncode(name)) & "[^""]*)""").Groups(1).Value)
            Assert.NotEqual("", link)
            Assert.Contains("#ctr" & List(1) & "_ContentPane .edited", New SiteClient().Get(link))
            Pick(host, p, name)
            host.Submit(p & "cmdClone", Nothing, False)
            host.Submit(p & "cmdUpdate", Nothing, False)
            Pick(host, p, "(New)" & name)
            Assert.Contains(".edited", host.Html)
            host.Submit(p & "cmdDelete", Nothing, False)
            Pick(host, p, name)
            host.Submit(p & "cmdDelete", Nothing, False)
            Assert.DoesNotContain(name & "<", host.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub ImportTemplateEditor_AddsEditsClonesAndDeletesAMappingTheImportOffers()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "ImportTemplateEditor")
        Dim name As String = Unique("Map").Replace(" ", "") & ".xml"
        host.Get(ControlUrl("ImportTemplateEditor"))
        Assert.Contains("value=""announcement""", host.Html)
        host.Submit(p & "cmdAddNew", Nothing, False)
        host.Submit(p & "cmdUpdate", Fields(p & "txtTemplateFile", name, p & "txtKeyWordofImportFile", "News", p & "txtRootName", "news", p & "txtItemNodeName", "channel/item", p & "txtTitleField", "title"), False)
        Pick(host, p, name)
        Assert.Contains("value=""channel/item""", host.Html)
        host.Submit(p & "cmdUpdate", Fields(p & "txtTitleField", "headline"), False)
        Pick(host, p, name)
        host.Submit(p & "cmdClone", Nothing, False)
        host.Submit(p & "cmdUpdate", Nothing, False)
        Dim importer As SiteClient = New SiteClient().Login("host", "host")
        importer.Get(ControlUrl("ImportFromAnnouncements"))
        Assert.Contains(">(New)" & name & "<", importer.Html)
        Pick(host, p, "(New)" & name)
        Assert.Contains("value=""headline""", host.Html)
        host.Submit(p & "cmdDelete", Nothing, False)
        Pick(host, p, name)
        host.Submit(p & "cmdDelete", Nothing, False)
        Assert.DoesNotContain(name & "<", host.Html)
        Assert.DoesNotContain(name & "<", importer.Get(ControlUrl("ImportFromAnnouncements")))
    End Sub

    <Fact>
    Public Sub Editors_TheTemplateEditorIsForEditorsAndLayoutDesigners_NamesLeavingTheFolderOrOfAnotherKindAreNotWritten()
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        Dim p As String = Prefix(List(1), "TemplateEditor")
        user.Get(ControlUrl("TemplateEditor"))
        Assert.DoesNotContain(p & "ListBox1", user.Html)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "LayoutDesignerRoles", "Subscribers;")
        Try
            user.Get(ControlUrl("TemplateEditor"))
            Assert.Contains(p & "ListBox1", user.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim stem As String = Unique("Out").Replace(" ", "")
        host.Get(ControlUrl("TemplateEditor"))
        host.Submit(p & "cmdAddNew", Nothing, False)
        host.Submit(p & "cmdUpdate", Fields(p & "txtName", "../" & stem & ".htm"), False)
        Assert.False(File.Exists(Path.Combine(SiteClient.SiteDir, "DesktopModules/DNNArticle/" & stem & ".htm")))
        Dim i As String = Prefix(List(1), "ImportTemplateEditor")
        host.Get(ControlUrl("ImportTemplateEditor"))
        host.Submit(i & "cmdAddNew", Nothing, False)
        host.Submit(i & "cmdUpdate", Fields(i & "txtTemplateFile", stem & ".txt"), False)
        Assert.False(File.Exists(Path.Combine(SiteClient.SiteDir, "DesktopModules/DNNArticle/ImportTemplates/" & stem & ".txt")))
        Dim c As String = Prefix(List(1), "CSSEditor")
        host.Get(ControlUrl("CSSEditor"))
        host.Submit(c & "cmdAddNew", Nothing, False)
        host.Submit(c & "cmdUpdate", Fields(c & "txtName", stem & ".txt"), False)
        Assert.False(File.Exists(Path.Combine(SiteClient.SiteDir, "DesktopModules/DNNArticle/TemplateCSS/" & stem & ".txt")))
    End Sub

    <Fact>
    Public Sub ImportFromAnnouncements_ImportsAnExportFileOfAPortalFolderIntoTheCategory()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "ImportFromCoreAnnouncements")
        Dim cat As String = Unique("Announced")
        Dim catId As Integer = NewCategory(cat)
        Dim first As String = Unique("Harbour opens"), second As String = Unique("Fair in June")
        Dim file As String = "content.Announcements." & Guid.NewGuid().ToString("N").Substring(0, 8) & ".xml"
        System.IO.File.WriteAllText(Path.Combine(SiteClient.SiteDir, "Portals/0/" & file),
            "<?xml version=""1.0"" encoding=""utf-8""?><content type=""Announcements"" version=""04.00.00""><announcements>" &
            "<announcement><title>" & first & "</title><url>http://example.com/harbour</url><description>&lt;p&gt;On Monday.&lt;/p&gt;</description><vieworder>1</vieworder><expires>2099-01-01</expires><publishdate>2024-05-01</publishdate><imagesource></imagesource></announcement>" &
            "<announcement><title>" & second & "</title><url></url><description>&lt;p&gt;A fair.&lt;/p&gt;</description><vieworder>2</vieworder><expires></expires><publishdate>2024-05-02</publishdate><imagesource></imagesource></announcement>" &
            "</announcements></content>")
        host.Get(ControlUrl("ImportFromAnnouncements"))
        host.Submit(p & "cboFolders", Fields(p & "cboFolders", ""), False)
        host.Submit(p & "cmdImport", Fields(p & "cboFiles", file, p & "cboCatalog", catId.ToString), False)
        Assert.Contains("The articles are imported.", host.Html)
        Assert.Equal("http://example.com/harbour", CStr(SiteClient.Sql("SELECT ReleatedURL FROM RALRORA_DNNArticle WHERE Title = @p0", first)))
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "template", "ITEM[[TITLE]]")
        Setting(List(1), "TemplateTypeSetting", "2")
        Try
            Dim page As String = New SiteClient().Get(ListUrl(catId))
            Assert.Contains("ITEM[" & first & "]", page)
            Assert.Contains("ITEM[" & second & "]", page)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub RssList_GivesOneFeedPerCategoryWithItsArticlesAndItsOwnSelfLink()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim catA As String = Unique("FeedA"), catB As String = Unique("FeedB")
        Dim a As Integer = NewCategory(catA)
        NewCategory(catB)
        Dim inA As String = Unique("InA"), inB As String = Unique("InB")
        AddArticle(host, inA, {catA})
        AddArticle(host, inB, {catB})
        Dim visitor As New SiteClient()
        visitor.Get(ControlUrl("RSSList"))
        Dim links As MatchCollection = Regex.Matches(visitor.Html, "<a id=""[^""]*lnkFeed[^""]*""[^>]*href=""([^""]*)"">([^<]*)</a>")
        Assert.Equal(CInt(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleCategory WHERE ModuleID = @p0", List(1))) + 1, links.Count)
        Dim feedA As String = HttpUtility.HtmlDecode(links.Cast(Of Match)().First(Function(m) m.Groups(2).Value.EndsWith(catA)).Groups(1).Value)
        Assert.Contains("categoryid=" & a & "&", feedA)
        Dim feed As New XmlDocument()
        feed.LoadXml(visitor.Get(feedA))
        Dim ns As New XmlNamespaceManager(feed.NameTable)
        ns.AddNamespace("atom", "http://www.w3.org/2005/Atom")
        Assert.Equal({inA}, feed.SelectNodes("/rss/channel/item/title").Cast(Of XmlNode)().Select(Function(n) n.InnerText).ToArray())
        Assert.Equal(SiteClient.BaseUrl & feedA, feed.SelectSingleNode("/rss/channel/atom:link/@href", ns).Value)
    End Sub

    <Fact>
    Public Sub ModuleActivate_EachButtonShowsTheServersRefusal_AnEmptyFieldIsRefused()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "ModuleActivate")
        host.Get(ControlUrl("ModuleActivate"))
        host.Submit(p & "btnAutoActivate", Fields(p & "txtInvoiceNumber", ""))
        Assert.Contains("The invoice number is not known.", host.Html)
        host.Submit(p & "btnAutoActivate", Fields(p & "txtInvoiceNumber", "INV-2024-0042"))
        Assert.Contains("The invoice number is not known.", host.Html)
        host.Submit(p & "btnManualpage")
        host.Submit(p & "btnMadeLicense", Fields(p & "txtActivateCode", ""))
        Assert.Contains("The activation code is not valid.", host.Html)
        host.Submit(p & "btnMadeLicense", Fields(p & "txtActivateCode", "A1B2-C3D4"))
        Assert.Contains("The activation code is not valid.", host.Html)
        Assert.Equal("", SiteClient.FormFields(host.Html)(p & "txtLicenseCode"))
        Assert.DoesNotContain("The module is activated.", host.Html)
    End Sub

    <Fact>
    Public Sub Pages_AddNewPopupSearchAndPopupTreeOpenSignedInAndNot()
        For Each site As SiteClient In {New SiteClient(), New SiteClient().Login("user", "user")}
            site.Get("/DesktopModules/DNNArticle/AddNew.aspx")
            Assert.Equal(200, site.Status)
            Assert.EndsWith("/DesktopModules/DNNArticle/Tools/Register.aspx", site.Url)
            site.Get("/DesktopModules/DNNArticle/PopupTree.aspx?mid=" & List(1))
            Assert.Equal(200, site.Status)
        Next
        Dim visitor As New SiteClient()
        visitor.Get("/DesktopModules/DNNArticle/PopupSearch.aspx")
        Assert.EndsWith("/Tools/Register.aspx", visitor.Url)
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        user.Get("/DesktopModules/DNNArticle/PopupSearch.aspx")
        Assert.Equal(200, user.Status)
        Assert.Contains("cboPortals", user.Html)
        Assert.Contains(">ViewDNNArticle<", user.Html)
    End Sub
End Class
