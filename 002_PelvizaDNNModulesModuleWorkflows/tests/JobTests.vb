Imports System.Text.RegularExpressions
Imports System.Web
Imports DnnSite.Tests
Imports Xunit

''' <summary>Each job of the module workflows, through the running site.</summary>
Public Class JobTests

    ''' <summary>
    ''' The host wraps an HTML module, and its text still shows with a toolbar offering Change, a
    ''' footer and the status with version 1.0. Unwrapping through the actions menu brings the plain
    ''' module back.
    ''' </summary>
    <Fact>
    Public Sub Console_WrapsAModule_WithToolbarAndFooter_UnwrapRestoresIt()
        GiveRights()
        ' page(0) is the page's tab id and page(1) the module's id, as the URLs and SQL in these
        ' tests use them.
        Dim page As Integer() = NewHtmlModule("Wrapped", "<p>Wrapped text</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        Assert.Contains("The module has been wrapped.", host.Html)
        Dim html As String = host.Get(PageUrl(page(0)))
        Assert.Contains("<p>Wrapped text</p>", html)
        Assert.Contains(Toolbar(page(1)) & "cmdChange", html)
        Assert.Contains("ctr" & page(1) & "_ModuleWrapper_WrapperFooterWrapper", html)
        Assert.Contains("Status: Published (version 1.0)", html)

        ' The actions menu renders each item as a __doPostBack call with HTML-encoded quotes; the
        ' groups capture the ctr...$dnnActions target and the numeric argument of the Unwrap item.
        Dim unwrap As Match = Regex.Match(html, "__doPostBack\(&#39;(ctr\d+\$dnnActions)&#39;,&#39;(\d+)&#39;\)"">Unwrap the module<")
        PostBack(host, unwrap.Groups(1).Value, unwrap.Groups(2).Value)
        Assert.Contains("<p>Wrapped text</p>", host.Html)
        Assert.DoesNotContain("_ModuleWrapper_", host.Html)
        ' The ModuleID is unchanged and its definition is Text/HTML again, so the module itself
        ' was restored rather than replaced.
        Assert.Equal("Text/HTML", SiteClient.Sql("SELECT d.FriendlyName FROM Modules m JOIN ModuleDefinitions d ON d.ModuleDefID = m.ModuleDefID WHERE m.ModuleID = @p0", page(1)))
    End Sub

    ''' <summary>
    ''' One full cycle: a change is approved, then a second change is rejected with a comment,
    ''' checking both what a visitor sees and what the history records.
    ''' </summary>
    <Fact>
    Public Sub Transitions_ChangeSubmitApprove_ThenAChangeRejected_EachStepInTheHistory()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Transitions", "<p>Published text</p>")
        Wrap(New SiteClient().Login("host", "host"), page(1))
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        Dim visitor As New SiteClient()
        ' For a guest, no name containing $ctlModeration$cmd, the part the moderation buttons
        ' share, appears on the page.
        Assert.DoesNotContain("$ctlModeration$cmd", New SiteClient().Login("guest", "guest").Get(PageUrl(page(0))))

        ' Each step is taken after loading the view that shows that module's toolbar: the plain
        ' page for the original, or the Draft or AwaitingApproval view for a draft.
        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange", "a first change")
        Dim draft As Integer = DraftOf(page(1))
        Assert.NotEqual(-1, draft)
        EditText(user, page(0), draft, "<p>Draft text</p>")
        ' Until approval the visitor still sees only the published text.
        Assert.Contains("<p>Published text</p>", visitor.Get(PageUrl(page(0))))
        Assert.DoesNotContain("<p>Draft text</p>", visitor.Html)

        ' The set of mail files is taken right before the submit and handed to MailedTo; the
        ' submit is expected to mail the admin alone.
        Dim mails As HashSet(Of String) = MailFiles()
        user.Get(PageUrl(page(0), "Draft"))
        TakeStep(user, draft, "cmdSubmit")
        Assert.Equal(New String() {"admin@localhost"}, MailedTo(mails))
        admin.Get(PageUrl(page(0), "AwaitingApproval"))
        Assert.Contains("<p>Draft text</p>", admin.Html)
        TakeStep(admin, draft, "cmdApprove")
        Assert.Contains("<p>Draft text</p>", visitor.Get(PageUrl(page(0))))
        ' Approval puts the draft's text on the original and leaves the original with no draft.
        Assert.Equal(-1, DraftOf(page(1)))

        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange")
        Dim second As Integer = DraftOf(page(1))
        EditText(user, page(0), second, "<p>Rejected text</p>")
        user.Get(PageUrl(page(0), "Draft"))
        TakeStep(user, second, "cmdSubmit")
        admin.Get(PageUrl(page(0), "AwaitingApproval"))
        TakeStep(admin, second, "cmdReject", "Not like this")
        ' Rejection leaves the published text as the first approval made it.
        Assert.Contains("<p>Draft text</p>", visitor.Get(PageUrl(page(0))))
        Assert.DoesNotContain("Rejected text", visitor.Html)

        ' History gives each module's recorded status ids in order. The approved and the rejected
        ' draft share their first two entries and differ in the last, while the original holds two
        ' equal entries.
        Assert.Equal("3,3", History(page(1)))
        Assert.Equal("1,2,3", History(draft))
        Assert.Equal("1,2,1", History(second))
        ' The rejection comment is stored against the original module, not the draft.
        Assert.Equal(1, Int("SELECT COUNT(*) FROM MwComments WHERE TargetType = 1 AND TargetId = @p0 AND Comment = 'Not like this'", page(1)))
    End Sub

    ''' <summary>
    ''' The console's WrapModule action adds a new module. The page, HTML desktop module and title
    ''' go through the ModuleSelector, and the result is a wrapper titled Fresh news on that page.
    ''' </summary>
    <Fact>
    Public Sub Console_AddsANewHtmlModuleWrappedOnThePage()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("New module page", "<p>Other</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        host.Get(PageUrl(Console(0)))
        ' Posted names follow the naming containers: the console module ctr{id}, its EditContent
        ' screen, then ctlModuleSelector's own controls.
        Dim prefix As String = "ctr" & Console(1) & "$EditContent$"
        ' The action is posted alone first; the process button is posted in the next request,
        ' together with the selector's fields.
        host.Submit(prefix & "cboActions", New Dictionary(Of String, String) From {{prefix & "cboActions", "WrapModule"}}, False)
        host.Submit(prefix & "cmdProcess", New Dictionary(Of String, String) From {
            {prefix & "ctlModuleSelector$cboTabs", page(0).ToString}, {prefix & "ctlModuleSelector$cboDesktopModules", host.OptionValue(prefix & "ctlModuleSelector$cboDesktopModules", "HTML")},
            {prefix & "ctlModuleSelector$txtTitle", "Fresh news"}}, False)
        ' The module is found by page, title and the wrapper definition name, which shows it was
        ' created already wrapped.
        Dim added As Integer = Int("SELECT tm.ModuleID FROM TabModules tm JOIN Modules m ON m.ModuleID = tm.ModuleID JOIN ModuleDefinitions d ON d.ModuleDefID = m.ModuleDefID " &
            "WHERE tm.TabID = @p0 AND tm.ModuleTitle = 'Fresh news' AND d.FriendlyName = 'Pelviza.ModuleWorkflows.ModuleWrapper'", page(0))
        Assert.Contains("<h2 class=""Head"">Fresh news</h2>", host.Get(PageUrl(page(0))))
        Assert.Contains(Toolbar(added) & "cmdChange", host.Html)
        Assert.Equal("3", History(added))
    End Sub

    ''' <summary>
    ''' Wrapper settings are saved as XML in the module's WrapperSettings setting, while the wrapped
    ''' HTML module's own token setting, shown on the same screen, keeps its effect.
    ''' </summary>
    <Fact>
    Public Sub WrapperSettings_SaveTheFlagsAndBlogPickers_AndTheWrappedModulesOwnSettings()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Settings", "<p>Site [Portal:PortalName]</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        host.Get("/Default.aspx?tabid=" & page(0) & "&ctl=Module&ModuleId=" & page(1))
        ' The wrapped module's settings control sits inside the screen, so the full name of its
        ' chkReplaceTokens box is read from the HTML rather than written out.
        Dim specific As String = Regex.Match(host.Html, "name=""([^""]*chkReplaceTokens)""").Groups(1).Value
        Assert.NotEqual("", specific)
        Const p As String = "ModuleSettings$"
        ' The blog check box and the view tab dropdown are posted one at a time, each in its own
        ' request, before cmdUpdate.
        host.Submit(p & "chkCanReactOnBlog", New Dictionary(Of String, String) From {{p & "chkCanReactOnBlog", "on"}}, False)
        host.Submit(p & "ddlTabModuleViewBlog", New Dictionary(Of String, String) From {{p & "ddlTabModuleViewBlog", page(0).ToString}}, False)
        ' chkIsModerated is posted as Nothing, and the saved XML below then holds IsModerated
        ' false.
        host.Submit("cmdUpdate", New Dictionary(Of String, String) From {
            {p & "chkIsModerated", Nothing}, {p & "chkCanLinkContent", "on"}, {p & "ddlModuleViewBlog", page(1).ToString}, {specific, "on"}}, False)

        Dim xml As String = Convert.ToString(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'WrapperSettings'", page(1)))
        Assert.Contains("<IsModerated>false</IsModerated>", xml)
        Assert.Contains("<CanLinkContent>true</CanLinkContent>", xml)
        Assert.Contains("<CanReactOnBlog>true</CanReactOnBlog>", xml)
        Assert.Contains("<BlogViewTabId>" & page(0) & "</BlogViewTabId>", xml)
        Assert.Contains("<BlogViewModId>" & page(1) & "</BlogViewModId>", xml)
        Dim html As String = host.Get(PageUrl(page(0)))
        ' [Portal:PortalName] became the site's name, so the wrapped module's token setting took
        ' effect; with moderation off, no toolbar is rendered.
        Assert.Contains("<p>Site My Website</p>", html)
        Assert.DoesNotContain(Toolbar(page(1)), html)
    End Sub

    ''' <summary>
    ''' Metadata saved for a wrapped module shows up in an anonymous visitor's page as the title and
    ''' the description and keywords meta tags.
    ''' </summary>
    <Fact>
    Public Sub ContentMetadata_SetsThePagesTitleAndMetaTags()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Metadata", "<p>Meta</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        host.Get(PageUrl(page(0)))
        ' The href is HTML-encoded in the page, so it is decoded before being requested.
        host.Get(System.Web.HttpUtility.HtmlDecode(Regex.Match(host.Html, "href=""([^""]*ctl=EditContentMetaDatas[^""]*)"">Content metadata<").Groups(1).Value))
        Dim p As String = "ctr" & page(1) & "$EditContentMetaDatas$"
        host.Submit(p & "cmdSave", New Dictionary(Of String, String) From {
            {p & "peMetaDatas$Title", "Our news"}, {p & "peMetaDatas$Description", "What is new"}, {p & "peMetaDatas$KeyWords", "news,today"}}, False)
        Dim html As String = New SiteClient().Get(PageUrl(page(0)))
        Assert.Matches("<title>\s*Our news\s*</title>", html)
        Assert.Contains("<meta name=""description"" content=""What is new""", html)
        Assert.Contains("<meta name=""keywords"" content=""news,today""", html)
    End Sub

    ''' <summary>
    ''' The page workflow runs through the dnnPAGEWORKFLOW skin object. Change makes a hidden copy
    ''' of the page and the submitter edits the copy's module. Approval then puts the new text on
    ''' the original and deletes the copy and its link row.
    ''' </summary>
    <Fact>
    Public Sub PageWorkflow_CopiesThePageToADraft_ApprovalCopiesItBackAndDeletesTheDraft()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Page flow", "<p>Page text</p>")
        Dim submitter As SiteClient = New SiteClient().Login("user", "user")
        submitter.Get(PageUrl(page(0)))
        submitter.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdChange", Nothing, False)
        ' MwLinkTabs ties the origin page to its copy, and the submitter is redirected to the
        ' copy, as PageWorkFlow does after Change.
        Dim draftTab As Integer = Int("SELECT TabIdcopy FROM MwLinkTabs WHERE TabIdorigin = @p0", page(0))
        Assert.Contains("tabid=" & draftTab, submitter.Url)
        ' The copy is hidden: its IsVisible is 0.
        Assert.Equal(0, Int("SELECT IsVisible FROM Tabs WHERE TabID = @p0", draftTab))
        Dim copy As Integer = Int("SELECT ModuleID FROM TabModules WHERE TabID = @p0", draftTab)
        EditText(submitter, draftTab, copy, "<p>Page text, changed</p>")
        ' The original keeps its old text until approval.
        Assert.Contains("<p>Page text</p>", New SiteClient().Get(PageUrl(page(0))))

        ' The copy offers Submit while its status is Draft; the admin then sees Approve on the
        ' same copy while it awaits approval.
        submitter.Get(PageUrl(draftTab))
        submitter.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdSubmit", Nothing, False)
        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        admin.Get(PageUrl(draftTab))
        admin.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdApprove", Nothing, False)
        Assert.Contains("<p>Page text, changed</p>", New SiteClient().Get(PageUrl(page(0))))
        ' After approval, both the copy's Tabs row and the link row are gone.
        Assert.Equal(0, Int("SELECT COUNT(*) FROM Tabs WHERE TabID = @p0", draftTab))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM MwLinkTabs WHERE TabIdorigin = @p0", page(0)))
    End Sub

    ''' <summary>
    ''' A malformed address is refused, then a valid set is saved. With notifications set to None
    ''' and CanApproveMyChanges off, the next submit sends no mail and the admin who submitted sees
    ''' no Approve button.
    ''' </summary>
    <Fact>
    Public Sub GeneralSettings_RefuseAMalformedEmail_SavedSettingsTakeEffectOnTheNextStep()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("General", "<p>General text</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        ' The portal's WorkflowSettings value is kept so the Finally block can put it back for the
        ' other tests.
        Dim saved As Object = SiteClient.Sql("SELECT SettingValue FROM PortalSettings WHERE PortalID = 0 AND SettingName = 'WorkflowSettings'")
        Try
            host.Get("/Default.aspx?tabid=" & Console(0) & "&mid=" & Console(1) & "&ctl=GeneralSettings")
            Dim p As String = "ctr" & Console(1) & "$GeneralSettings$"
            ' The second address ends at the @, so the whole list is refused with a message.
            host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "txtEmail", "desk@example.com;desk@"}}, False)
            Assert.Contains("An e-mail address is not valid.", host.Html)
            ' chkCanApproveMyChanges is posted as Nothing, which the last assertion shows as the
            ' admin being unable to approve the admin's own submission.
            host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {
                {p & "txtEmail", "desk@example.com;news@example.org"}, {p & "rblNotificationType", "None"}, {p & "chkCanApproveMyChanges", Nothing},
                {p & "ctlCategoryModule$cboModules", BlogList(1).ToString}}, False)
            Assert.Contains("<NotificationEmails>desk@example.com;news@example.org</NotificationEmails>", Convert.ToString(SiteClient.Sql("SELECT SettingValue FROM PortalSettings WHERE PortalID = 0 AND SettingName = 'WorkflowSettings'")))
            ' The category module is stored in the console module's WrapperSettings, not in the
            ' portal settings.
            Assert.Contains("<CategoriesModuleId>" & BlogList(1) & "</CategoriesModuleId>", Convert.ToString(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'WrapperSettings'", Console(1))))

            Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
            admin.Get(PageUrl(page(0)))
            TakeStep(admin, page(1), "cmdChange")
            Dim draft As Integer = DraftOf(page(1))
            Dim mails As HashSet(Of String) = MailFiles()
            admin.Get(PageUrl(page(0), "Draft"))
            TakeStep(admin, draft, "cmdSubmit")
            Assert.Empty(MailedTo(mails))
            Assert.Contains("Awaiting approval", admin.Html)
            ' The step is awaiting approval, yet there is no Approve button: the last action is
            ' the admin's own, and own changes may not be approved.
            Assert.DoesNotContain(Toolbar(draft) & "cmdApprove", admin.Html)
        Finally
            ' Delete then insert, so a portal that had no such row before the test is left without
            ' one.
            SiteClient.Sql("DELETE FROM PortalSettings WHERE PortalID = 0 AND SettingName = 'WorkflowSettings'")
            If saved IsNot Nothing Then SiteClient.Sql("INSERT INTO PortalSettings (PortalID, SettingName, SettingValue) VALUES (0, 'WorkflowSettings', @p0)", saved)
        End Try
    End Sub

    ''' <summary>
    ''' A postback filter built on the Filtering settings screen escapes &amp; in the HTML editor's
    ''' posted text, and Reset drops a filter added after the save.
    ''' </summary>
    <Fact>
    Public Sub FilteringSettings_ASavedPostBackFilterEscapesAPostedValue_ResetDropsWhatIsNotSaved()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Filtered", "<p>Filtered</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        host.Get("/Default.aspx?tabid=" & Console(0) & "&mid=" & Console(1) & "&ctl=Edit")
        Dim screen As String = "ctr" & Console(1) & "$FilteringSettings$"
        Dim p As String = screen & "peFiltering$PostBackFilters$"
        ' Counts the filters on screen by their Name inputs; it reads host.Html at each call, so
        ' it follows the latest response.
        Dim filters As Func(Of Integer) = Function() Regex.Matches(host.Html, "name=""" & Regex.Escape(p) & "item\d+\$Name""").Count
        ' The new filter's prefix is taken from the count before adding: items number from 0, so
        ' with two filters the new one is item2.
        Dim f As String = p & "item" & filters() & "$"
        ' Each add is posted on its own, and the fields filled in so far go with the next button
        ' posted.
        host.Submit(p & "add", Nothing, False)
        host.Submit(f & "Expression$properties$TransformList$add", New Dictionary(Of String, String) From {{f & "Name", "No tags"}}, False)
        host.Submit(f & "Modules$add", New Dictionary(Of String, String) From {
            {f & "Expression$properties$TransformList$item0$Pattern", "&"}, {f & "Expression$properties$TransformList$item0$Replacement", "&amp;"}}, False)
        host.Submit(f & "Modules$item0$Keys$add", New Dictionary(Of String, String) From {{f & "Modules$item0$FriendlyName", "Text/HTML"}}, False)
        host.Submit(f & "Modules$item0$Keys$item0$WebControls$add", New Dictionary(Of String, String) From {{f & "Modules$item0$Keys$item0$Key", "Edit"}}, False)
        ' The filter targets the wrapped HTML module's editor text box, named by its full posted
        ' name under the wrapper.
        host.Submit(screen & "cmdSave", New Dictionary(Of String, String) From {
            {f & "Modules$item0$Keys$item0$WebControls$item0$ControlId", "ctr" & page(1) & "$ModuleWrapper$EditHtml$txtDesktopHTML"}}, False)
        Dim saved As Integer = filters()
        host.Submit(p & "add", Nothing, False)
        Assert.Equal(saved + 1, filters())
        host.Submit(screen & "cmdReset", Nothing, False)
        ' Reset returns to the saved filters, dropping the one added after the save.
        Assert.Equal(saved, filters())

        EditText(host, page(0), page(1), "<b>bold</b> text")
        ' Decoded once, the stored text still holds the tags as entities, which shows the filter
        ' escaped the posted &.
        Assert.Equal("&lt;b&gt;bold&lt;/b&gt; text", System.Web.HttpUtility.HtmlDecode(CStr(SiteClient.Sql("SELECT DesktopHtml FROM HtmlText WHERE ModuleID = @p0", page(1)))))
    End Sub

    ''' <summary>
    ''' A category given only to Administrators is offered by the wrapper's category selector to the
    ''' admin, but not to a plain user, who still sees the selector.
    ''' </summary>
    <Fact>
    Public Sub CategoryPermissions_ACategoryGivenToARole_TheWrapperOffersItOnlyToThatRole()
        GiveRights()
        ' A random suffix keeps the category name unique across runs, so the option checks below
        ' cannot match an older category.
        Dim name As String = "Restricted " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim category As Integer = NewCategory(name)
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        UseBlogCategories(host)
        Dim page As Integer() = NewHtmlModule("Categories", "<p>Categorised</p>")
        Wrap(host, page(1))
        SetWrapper(host, page, "chkIsCategoriesEnabled")

        host.Get("/Default.aspx?tabid=" & Console(0) & "&mid=" & Console(1) & "&ctl=CatPerm")
        Dim p As String = "ctr" & Console(1) & "$EditCategoriesPermissions$"
        host.Submit(p & "ddlSelectCategories", New Dictionary(Of String, String) From {{p & "ddlSelectCategories", category.ToString}}, False)
        ' Takes the name of the Administrators role's check box and the index that ends that name,
        ' which is posted as the box's value.
        Dim box As Match = Regex.Match(host.Html, "name=""([^""]*chkRoles\$(\d+))""[^>]*/><label[^>]*>Administrators<")
        host.Submit(p & "lnkUpdate", New Dictionary(Of String, String) From {{box.Groups(1).Value, box.Groups(2).Value}}, False)

        Dim edit As String = "/Default.aspx?tabid=" & page(0) & "&ctl=Edit&mid=" & page(1)
        Assert.Contains(">" & name & "</option>", New SiteClient().Login("admin", "admin").Get(edit))
        ChooseCategory(New SiteClient().Login("admin", "admin"), edit, page(1), category)
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        ' The user still gets the category list box, only without the restricted option.
        Assert.Contains("$ctlCatSelect$lbCategories", user.Get(edit))
        Assert.DoesNotContain(">" & name & "</option>", user.Html)
    End Sub

    ''' <summary>
    ''' Related contents picked in the footer's picker are listed first, in picked order, followed
    ''' by a content sharing the main one's category.
    ''' </summary>
    <Fact>
    Public Sub RelatedContents_TwoPicked_TheFooterListsThemThenAContentOfItsCategory_ItsEditButtonOpensThePicker()
        GiveRights()
        Dim category As Integer = NewCategory("Related " & Guid.NewGuid().ToString("N").Substring(0, 6))
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        UseBlogCategories(host)
        Dim main As Integer() = NewHtmlModule("Main", "<p>Main</p>"), first As Integer() = NewHtmlModule("First", "<p>1</p>")
        Dim second As Integer() = NewHtmlModule("Second", "<p>2</p>"), sameCategory As Integer() = NewHtmlModule("Same category", "<p>3</p>")
        ' Every module is wrapped with categories and content linking turned on.
        For Each page As Integer() In {main, first, second, sameCategory}
            Wrap(host, page(1))
            SetWrapper(host, page, "chkIsCategoriesEnabled", "chkCanLinkContent")
        Next
        Dim edit As String = "/Default.aspx?tabid=" & main(0) & "&ctl=Edit&mid=" & main(1)
        ChooseCategory(host, edit, main(1), category)
        ' It has the same category as main, so it shows as related without being picked.
        ChooseCategory(host, "/Default.aspx?tabid=" & sameCategory(0) & "&ctl=Edit&mid=" & sameCategory(1), sameCategory(1), category)

        host.Get(edit)
        ' Main's footer button for related contents leads to the picker for main.
        host.Submit("ctr" & main(1) & "$ModuleWrapper$ctlWrapperFooter$ctlViewRelatedContent$cmdRelatedContent", Nothing, False)
        Assert.Contains("ctl=EditRelatedContents", host.Url)
        Assert.Contains("RelatedMid=" & main(1), host.Url)
        Dim picker As String = host.Url
        PickRelated(host, host.Url, main(1), first(1), second(1))

        Dim html As String = New SiteClient().Get(PageUrl(main(0)))
        ' The related list starts at mwRelated and ends at its first </ul>; the link texts in it
        ' are compared in order.
        Dim related As String = html.Substring(html.IndexOf("mwRelated"))
        Assert.Equal(New String() {"First", "Second", "Same category"}, Regex.Matches(related.Substring(0, related.IndexOf("</ul>")), ">([^<]+)</a>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray())

        ' A text beside the first one on its page has the same link; picked too, the link is listed once.
        Dim besideFirst As Integer() = NewHtmlModule("Beside first", "<p>4</p>")
        ' Moves besideFirst onto first's page as its second module.
        SiteClient.Sql("UPDATE TabModules SET TabID = @p0, ModuleOrder = 2 WHERE ModuleID = @p1", first(0), besideFirst(1))
        Wrap(host, besideFirst(1))
        PickRelated(host, picker, main(1), besideFirst(1))
        ' The picker's assigned list ends with Beside first, after any number of other options.
        Assert.Matches("lstAssigned""[^>]*>(\s*<option[^>]*>[^<]*</option>)*\s*<option[^>]*>Beside first<", host.Get(picker))
        html = New SiteClient().Get(PageUrl(main(0)))
        related = html.Substring(html.IndexOf("mwRelated"))
        Assert.Equal(New String() {"First", "Second", "Same category"}, Regex.Matches(related.Substring(0, related.IndexOf("</ul>")), ">([^<]+)</a>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray())
    End Sub

    ''' <summary>
    ''' Reacting on a blog entry makes the user's reaction a published entry in the user's own blog,
    ''' carrying the article's title, category and related content. The article gets a comment
    ''' linking to the reaction, and the user lands on the reaction's edit screen.
    ''' </summary>
    <Fact>
    Public Sub ReactOnBlog_AnApprovedEntryWithTheArticlesCategoriesAndRelated_ALinkingComment_ThenTheEntrysEdit()
        GiveRights()
        Dim name As String = "Blogging " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim category As Integer = NewCategory(name)
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        UseBlogCategories(host)
        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        ' Both admin and user get a blog; the article goes in the admin's blog and the reaction in
        ' the user's.
        HaveBlog(admin, "Admin's blog")
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        HaveBlog(user, "User's blog")
        Dim linked As Integer() = NewHtmlModule("Linked", "<p>Linked</p>")
        Wrap(host, linked(1))
        Dim view As Integer() = NewModule("View Blog", "Blog")
        admin.Get("/Default.aspx?tabid=" & view(0) & "&ctl=Edit_Entry&mid=" & view(1))
        Dim e As String = "ctr" & view(1) & "$EditEntry$"
        ' The body repeats one sentence 40 times; the article's id is then the highest EntryID
        ' with the unique title.
        admin.Submit(e & "cmdUpdate", New Dictionary(Of String, String) From {{e & "txtTitle", name}, {e & "txtEntry", "<p>" & String.Concat(Enumerable.Repeat("今日の記事です。", 40)) & "</p>"}, {e & "chkPublished", "on"}}, False)
        Dim article As Integer = Int("SELECT MAX(EntryID) FROM Blog_Entries WHERE Title = @p0", name)

        Wrap(host, view(1))
        host.Get("/Default.aspx?tabid=" & view(0) & "&ctl=Module&ModuleId=" & view(1))
        Const s As String = "ModuleSettings$"
        ' The wrapper's blog settings are posted one by one as their own postbacks before
        ' cmdUpdate saves them all, with categories and linking on.
        host.Submit(s & "chkCanReactOnBlog", New Dictionary(Of String, String) From {{s & "chkCanReactOnBlog", "on"}}, False)
        host.Submit(s & "ddlTabModuleBlog", New Dictionary(Of String, String) From {{s & "ddlTabModuleBlog", BlogList(0).ToString}}, False)
        host.Submit(s & "ddlTabModuleViewBlog", New Dictionary(Of String, String) From {{s & "ddlTabModuleViewBlog", view(0).ToString}}, False)
        host.Submit("cmdUpdate", New Dictionary(Of String, String) From {{s & "ddlModuleBlog", BlogList(1).ToString}, {s & "ddlModuleViewBlog", view(1).ToString},
            {s & "chkIsCategoriesEnabled", "on"}, {s & "chkCanLinkContent", "on"}}, False)
        ' Through the blog view module's wrapper, the article gets the category and has Linked as
        ' a related content.
        ChooseCategory(admin, "/Default.aspx?tabid=" & view(0) & "&ctl=Edit_Entry&mid=" & view(1) & "&EntryID=" & article, view(1), category)
        PickRelated(admin, "/Default.aspx?tabid=" & view(0) & "&ctl=EditRelatedContents&mid=" & view(1) & "&RelatedMid=" & view(1) & "&RelatedContentId=" & article, view(1), linked(1))

        user.Get(PageUrl(view(0)) & "&EntryID=" & article)
        user.Submit("ctr" & view(1) & "$ModuleWrapper$ctlWrapperFooter$ctlReactOnBlog$lnkReactOnBlog", Nothing, False)
        ' The reaction is the user's published entry with the article's title.
        Dim reaction As Integer = Int("SELECT e.EntryID FROM Blog_Entries e JOIN Blog_Blogs b ON b.BlogID = e.BlogID JOIN Users u ON u.UserID = b.UserID WHERE u.Username = 'user' AND e.Title = @p0 AND e.Published = 1", name)
        Assert.Contains("ctl=Edit_Entry", user.Url)
        Assert.Contains("EntryID=" & reaction, user.Url)
        Assert.Contains("value=""" & name & """", user.Html)
        ' The reaction's edit screen lists the article's category as the first option of its
        ' chosen categories box.
        Assert.Matches("lbCategoriesChoisies""[^>]*>\s*<option value=""" & category & """>" & name & "<", user.Html)
        ' The article holds one comment linking to the reaction's EntryID.
        Assert.Equal(1, Int("SELECT COUNT(*) FROM Blog_Comments WHERE EntryID = @p0 AND Comment LIKE @p1", article, "%EntryID=" & reaction & """>%"))
        Assert.Contains(">Linked</a>", user.Get(PageUrl(view(0)) & "&EntryID=" & reaction))
    End Sub

    ''' <summary>
    ''' The console's page moderation list colours a page with a draft copy differently from one
    ''' awaiting approval, and its View button leads to the copy.
    ''' </summary>
    <Fact>
    Public Sub PageModerateList_MarksADraftCopyAndAPageAwaitingApproval_AndLeadsToTheCopy()
        GiveRights()
        Dim drafted As Integer() = NewHtmlModule("Drafted page", "<p>Drafted</p>"), submitted As Integer() = NewHtmlModule("Submitted page", "<p>Submitted</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        ' Both pages are copied; only the second one's copy is then submitted.
        For Each page As Integer() In {drafted, submitted}
            host.Get(PageUrl(page(0)))
            host.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdChange", Nothing, False)
        Next
        Dim draftCopy As Integer = Int("SELECT TabIdcopy FROM MwLinkTabs WHERE TabIdorigin = @p0", drafted(0))
        host.Get(PageUrl(Int("SELECT TabIdcopy FROM MwLinkTabs WHERE TabIdorigin = @p0", submitted(0))))
        host.Submit("dnnPAGEWORKFLOW$ctlModeration$cmdSubmit", Nothing, False)

        host.Get("/Default.aspx?tabid=" & Console(0) & "&mid=" & Console(1) & "&ctl=PageModerateList")
        ' Matches a tree node by the page's name; the groups give the __doPostBack target and
        ' argument, then the node's font colour.
        Dim node As Func(Of Integer, Match) = Function(tab) Regex.Match(host.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;([^&]*)&#39;\)""[^>]*><font color = (#\w+)>" & Regex.Escape(Convert.ToString(SiteClient.Sql("SELECT TabName FROM Tabs WHERE TabID = @p0", tab))) & "<")
        ' A page with a draft copy is marked #2488af, and a submitted one #d76e40.
        Assert.Equal("#2488af", node(drafted(0)).Groups(3).Value)
        Assert.Equal("#d76e40", node(submitted(0)).Groups(3).Value)
        Dim draftNode As Match = node(drafted(0))
        ' Selecting the drafted page's node and then View should open its copy.
        PostBack(host, draftNode.Groups(1).Value, draftNode.Groups(2).Value)
        host.Submit("ctr" & Console(1) & "$PageModerateList$cmdView")
        Assert.Contains("tabid=" & draftCopy, host.Url)
    End Sub

    ''' <summary>
    ''' The approval screen refuses the user. The admin approves one submitted draft and rejects
    ''' another with a comment, and each then leaves the list.
    ''' </summary>
    <Fact>
    Public Sub ApproveContents_ApprovesOneRejectsOneWithAComment_TheyThatMayNotApproveAreNotAuthorized()
        GiveRights()
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim drafts As New List(Of Integer), origins As New List(Of Integer)
        ' Two modules are wrapped, changed and submitted by the user, giving one draft to approve
        ' and one to reject.
        For Each title As String In {"To approve", "To reject"}
            Dim page As Integer() = NewHtmlModule(title, "<p>" & title & "</p>")
            Wrap(host, page(1))
            origins.Add(page(1))
            user.Get(PageUrl(page(0)))
            TakeStep(user, page(1), "cmdChange")
            drafts.Add(DraftOf(page(1)))
            user.Get(PageUrl(page(0), "Draft"))
            TakeStep(user, drafts.Last(), "cmdSubmit")
        Next
        Dim screen As String = "/Default.aspx?tabid=" & Console(0) & "&ctl=ApproveContents&mid=" & Console(1)
        user.Get(screen)
        Assert.Contains("ctl=NotAuthorized", user.Url)

        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        admin.Get(screen)
        Dim p As String = "ctr" & Console(1) & "$ContentList$ApproveContents$"
        ' Finds the content check box whose row holds the draft's id in ctlModuleId; it gives ""
        ' once that draft is no longer listed.
        Dim box As Func(Of Integer, String) = Function(draft) Regex.Match(admin.Html, "name=""([^""]*\$chkContent)""[^<]*<input[^>]*ctlModuleId""[^>]*value=""" & draft & """").Groups(1).Value
        admin.Submit(p & "ctlModeration$cmdApprove", New Dictionary(Of String, String) From {{box(drafts(0)), "on"}}, False)
        ' The approved and rejected drafts end with the same histories as in the transitions test,
        ' and the comment is stored against the original module.
        Assert.Equal("1,2,3", History(drafts(0)))
        Assert.Equal("", box(drafts(0)))
        admin.Submit(p & "ctlModeration$cmdReject", New Dictionary(Of String, String) From {{box(drafts(1)), "on"}, {p & "ctlModeration$txtComment", "Not this time"}}, False)
        Assert.Equal("1,2,1", History(drafts(1)))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM MwComments WHERE TargetType = 1 AND TargetId = @p0 AND Comment = 'Not this time'", origins(1)))
        Assert.Equal("", box(drafts(1)))
    End Sub

    ''' <summary>
    ''' The content list shows the wrapped content twice, awaiting approval at version 1.1 and
    ''' published at 1.0; with MaxItems 1, only the awaiting row stays.
    ''' </summary>
    <Fact>
    Public Sub ContentList_ListsTheWrappedContentsWithTheirStatus_ItsSettingsSave()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Listed", "<p>Listed</p>")
        Wrap(New SiteClient().Login("host", "host"), page(1))
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange")
        user.Get(PageUrl(page(0), "Draft"))
        TakeStep(user, DraftOf(page(1)), "cmdSubmit")

        ' list(0) is used as the content list's page and list(1) as its module id.
        Dim list As Integer() = SiteClient.PageOf("Pelviza.ModuleWorkflows.ContentList")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Try
            host.Get(PageUrl(list(0)))
            Assert.Matches(">Listed</a></td><td>Awaiting approval</td><td>1.1</td>", host.Html)
            Assert.Matches(">Listed</a></td><td>Published</td><td>1.0</td>", host.Html)
            host.Get(HttpUtility.HtmlDecode(Regex.Match(host.Html, "href=""([^""]*)"">Settings of the list<").Groups(1).Value))
            Dim p As String = "ctr" & list(1) & "$ListSettings$"
            host.Submit(p & "cmdUpdateList", New Dictionary(Of String, String) From {{p & "peListSettings$MaxItems", "1"}}, False)
            Assert.Single(Regex.Matches(host.Html, "<tr>\s*<td><a ").Cast(Of Match))
            Assert.Matches(">Listed</a></td><td>Awaiting approval</td>", host.Html)
        Finally
            ' The list's ContentSettings are deleted, so later runs start without the saved
            ' MaxItems.
            SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'ContentSettings'", list(1))
        End Try
    End Sub

    ''' <summary>
    ''' [ContentN:Title] takes the Nth related content in picked order; with second picked before
    ''' first, the text becomes "See Second token and First token."
    ''' </summary>
    <Fact>
    Public Sub TemplateTokens_ContentN_ShowTheWrappersRelatedContents()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Tokens", "<p>See [Content0:Title] and [Content1:Title].</p>")
        Dim first As Integer() = NewHtmlModule("First token", "<p>1</p>"), second As Integer() = NewHtmlModule("Second token", "<p>2</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        For Each wrapped As Integer() In {page, first, second}
            Wrap(host, wrapped(1))
        Next
        ' Token replacement is turned on for the page's wrapper before the picks.
        SetWrapper(host, page, "chkApplyTokenReplace")
        PickRelated(host, "/Default.aspx?tabid=" & page(0) & "&ctl=EditRelatedContents&mid=" & page(1), page(1), second(1), first(1))
        Assert.Contains("<p>See Second token and First token.</p>", New SiteClient().Get(PageUrl(page(0))))
    End Sub

End Class
