Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

''' <summary>Each job of the module workflows, through the running site.</summary>
Public Class JobTests

    <Fact>
    Public Sub Console_WrapsAModule_WithToolbarAndFooter_UnwrapRestoresIt()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Wrapped", "<p>Wrapped text</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        Assert.Contains("The module has been wrapped.", host.Html)
        Dim html As String = host.Get(PageUrl(page(0)))
        Assert.Contains("<p>Wrapped text</p>", html)
        Assert.Contains(Toolbar(page(1)) & "cmdChange", html)
        Assert.Contains("ctr" & page(1) & "_ModuleWrapper_WrapperFooterWrapper", html)
        Assert.Contains("Status: Published (version 1.0)", html)

        Dim unwrap As Match = Regex.Match(html, "__doPostBack\(&#39;(ctr\d+\$dnnActions)&#39;,&#39;(\d+)&#39;\)"">Unwrap the module<")
        PostBack(host, unwrap.Groups(1).Value, unwrap.Groups(2).Value)
        Assert.Contains("<p>Wrapped text</p>", host.Html)
        Assert.DoesNotContain("_ModuleWrapper_", host.Html)
        Assert.Equal("Text/HTML", SiteClient.Sql("SELECT d.FriendlyName FROM Modules m JOIN ModuleDefinitions d ON d.ModuleDefID = m.ModuleDefID WHERE m.ModuleID = @p0", page(1)))
    End Sub

    <Fact>
    Public Sub Transitions_ChangeSubmitApprove_ThenAChangeRejected_EachStepInTheHistory()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Transitions", "<p>Published text</p>")
        Wrap(New SiteClient().Login("host", "host"), page(1))
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        Dim visitor As New SiteClient()
        Assert.DoesNotContain("$ctlModeration$cmd", New SiteClient().Login("guest", "guest").Get(PageUrl(page(0))))

        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange", "a first change")
        Dim draft As Integer = DraftOf(page(1))
        Assert.NotEqual(-1, draft)
        EditText(user, page(0), draft, "<p>Draft text</p>")
        Assert.Contains("<p>Published text</p>", visitor.Get(PageUrl(page(0))))
        Assert.DoesNotContain("<p>Draft text</p>", visitor.Html)

        Dim mails As HashSet(Of String) = MailFiles()
        user.Get(PageUrl(page(0), "Draft"))
        TakeStep(user, draft, "cmdSubmit")
        Assert.Equal(New String() {"admin@localhost"}, MailedTo(mails))
        admin.Get(PageUrl(page(0), "AwaitingApproval"))
        Assert.Contains("<p>Draft text</p>", admin.Html)
        TakeStep(admin, draft, "cmdApprove")
        Assert.Contains("<p>Draft text</p>", visitor.Get(PageUrl(page(0))))
        Assert.Equal(-1, DraftOf(page(1)))

        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange")
        Dim second As Integer = DraftOf(page(1))
        EditText(user, page(0), second, "<p>Rejected text</p>")
        user.Get(PageUrl(page(0), "Draft"))
        TakeStep(user, second, "cmdSubmit")
        admin.Get(PageUrl(page(0), "AwaitingApproval"))
        TakeStep(admin, second, "cmdReject", "Not like this")
        Assert.Contains("<p>Draft text</p>", visitor.Get(PageUrl(page(0))))
        Assert.DoesNotContain("Rejected text", visitor.Html)

        Assert.Equal("3,3", History(page(1)))
        Assert.Equal("1,2,3", History(draft))
        Assert.Equal("1,2,1", History(second))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM MwComments WHERE TargetType = 1 AND TargetId = @p0 AND Comment = 'Not like this'", page(1)))
    End Sub

    <Fact>
    Public Sub Console_AddsANewHtmlModuleWrappedOnThePage()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("New module page", "<p>Other</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        host.Get(PageUrl(Console(0)))
        Dim prefix As String = "ctr" & Console(1) & "$EditContent$"
        host.Submit(prefix & "cboActions", New Dictionary(Of String, String) From {{prefix & "cboActions", "WrapModule"}}, False)
        host.Submit(prefix & "cmdProcess", New Dictionary(Of String, String) From {
            {prefix & "ctlModuleSelector$cboTabs", page(0).ToString}, {prefix & "ctlModuleSelector$cboDesktopModules", host.OptionValue(prefix & "ctlModuleSelector$cboDesktopModules", "HTML")},
            {prefix & "ctlModuleSelector$txtTitle", "Fresh news"}}, False)
        Dim added As Integer = Int("SELECT tm.ModuleID FROM TabModules tm JOIN Modules m ON m.ModuleID = tm.ModuleID JOIN ModuleDefinitions d ON d.ModuleDefID = m.ModuleDefID " &
            "WHERE tm.TabID = @p0 AND tm.ModuleTitle = 'Fresh news' AND d.FriendlyName = 'Pelviza.ModuleWorkflows.ModuleWrapper'", page(0))
        Assert.Contains("<h2 class=""Head"">Fresh news</h2>", host.Get(PageUrl(page(0))))
        Assert.Contains(Toolbar(added) & "cmdChange", host.Html)
        Assert.Equal("3", History(added))
    End Sub

    <Fact>
    Public Sub WrapperSettings_SaveTheFlagsAndBlogPickers_AndTheWrappedModulesOwnSettings()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Settings", "<p>Site [Portal:PortalName]</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        host.Get("/Default.aspx?tabid=" & page(0) & "&ctl=Module&ModuleId=" & page(1))
        Dim specific As String = Regex.Match(host.Html, "name=""([^""]*chkReplaceTokens)""").Groups(1).Value
        Assert.NotEqual("", specific)
        Const p As String = "ModuleSettings$"
        host.Submit(p & "chkCanReactOnBlog", New Dictionary(Of String, String) From {{p & "chkCanReactOnBlog", "on"}}, False)
        host.Submit(p & "ddlTabModuleViewBlog", New Dictionary(Of String, String) From {{p & "ddlTabModuleViewBlog", page(0).ToString}}, False)
        host.Submit("cmdUpdate", New Dictionary(Of String, String) From {
            {p & "chkIsModerated", Nothing}, {p & "chkCanLinkContent", "on"}, {p & "ddlModuleViewBlog", page(1).ToString}, {specific, "on"}}, False)

        Dim xml As String = Convert.ToString(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'WrapperSettings'", page(1)))
        Assert.Contains("<IsModerated>false</IsModerated>", xml)
        Assert.Contains("<CanLinkContent>true</CanLinkContent>", xml)
        Assert.Contains("<CanReactOnBlog>true</CanReactOnBlog>", xml)
        Assert.Contains("<BlogViewTabId>" & page(0) & "</BlogViewTabId>", xml)
        Assert.Contains("<BlogViewModId>" & page(1) & "</BlogViewModId>", xml)
        Dim html As String = host.Get(PageUrl(page(0)))
        Assert.Contains("<p>Site My Website</p>", html)
        Assert.DoesNotContain(Toolbar(page(1)), html)
    End Sub

    <Fact>
    Public Sub ContentMetadata_SetsThePagesTitleAndMetaTags()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Metadata", "<p>Meta</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        host.Get(PageUrl(page(0)))
        host.Get(System.Web.HttpUtility.HtmlDecode(Regex.Match(host.Html, "href=""([^""]*ctl=EditContentMetaDatas[^""]*)"">Content metadata<").Groups(1).Value))
        Dim p As String = "ctr" & page(1) & "$EditContentMetaDatas$"
        host.Submit(p & "cmdSave", New Dictionary(Of String, String) From {
            {p & "peMetaDatas$Title", "Our news"}, {p & "peMetaDatas$Description", "What is new"}, {p & "peMetaDatas$KeyWords", "news,today"}}, False)
        Dim html As String = New SiteClient().Get(PageUrl(page(0)))
        Assert.Matches("<title>\s*Our news\s*</title>", html)
        Assert.Contains("<meta name=""description"" content=""What is new""", html)
        Assert.Contains("<meta name=""keywords"" content=""news,today""", html)
    End Sub

    <Fact>
    Public Sub PageWorkflow_CopiesThePageToADraft_ApprovalCopiesItBackAndDeletesTheDraft()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Page flow", "<p>Page text</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        host.Get(PageUrl(page(0)))
        host.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdChange", Nothing, False)
        Dim draftTab As Integer = Int("SELECT TabIdcopy FROM MwLinkTabs WHERE TabIdorigin = @p0", page(0))
        Assert.Contains("tabid=" & draftTab, host.Url)
        Assert.Equal(0, Int("SELECT IsVisible FROM Tabs WHERE TabID = @p0", draftTab))
        Dim copy As Integer = Int("SELECT ModuleID FROM TabModules WHERE TabID = @p0", draftTab)
        EditText(host, draftTab, copy, "<p>Page text, changed</p>")
        Assert.Contains("<p>Page text</p>", New SiteClient().Get(PageUrl(page(0))))

        host.Get(PageUrl(draftTab))
        host.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdSubmit", Nothing, False)
        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        admin.Get(PageUrl(draftTab))
        admin.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdApprove", Nothing, False)
        Assert.Contains("<p>Page text, changed</p>", New SiteClient().Get(PageUrl(page(0))))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM Tabs WHERE TabID = @p0", draftTab))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM MwLinkTabs WHERE TabIdorigin = @p0", page(0)))
    End Sub

End Class
