Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

''' <summary>The rules the workflow rests on: which step is open to whom and when, the draft and its origin, the recipients of the notices.</summary>
Public Class RuleTests

    <Fact>
    Public Sub Steps_AreTakenOnlyFromTheirStatus_AndByThoseWithTheRight()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Rules", "<p>Rule text</p>")
        ' NewHtmlModule returns {tab, module}. Wrapping is done as host so that the module gets
        ' the workflow toolbar that TakeStep posts to.
        Wrap(New SiteClient().Login("host", "host"), page(1))
        ' The guest user is in neither role that GiveRights grants, so its cmdChange must not
        ' create a draft, and DraftOf must return -1 because no link row exists.
        Dim guest As SiteClient = New SiteClient().Login("guest", "guest")
        guest.Get(PageUrl(page(0)))
        TakeStep(guest, page(1), "cmdChange")
        Assert.Equal(-1, DraftOf(page(1)))

        ' The user "user" is a Subscriber, which holds the submit right, so its cmdChange creates
        ' a draft copy linked to page(1).
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange")
        Dim draft As Integer = DraftOf(page(1))
        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        ' Admin is an approver, but the draft is not yet submitted. The toolbar must offer no
        ' approve button, and a forced approve post must leave the history at the single status
        ' recorded by the change.
        admin.Get(PageUrl(page(0), "Draft"))
        Assert.DoesNotContain(Toolbar(draft) & "cmdApprove", admin.Html)
        TakeStep(admin, draft, "cmdApprove")
        Assert.Equal("1", History(draft))

        user.Get(PageUrl(page(0), "Draft"))
        ' This submit appends the second status. The approve that the user forces afterwards must
        ' add nothing, because the user lacks the approve right, so the history stays "1,2".
        TakeStep(user, draft, "cmdSubmit")
        user.Get(PageUrl(page(0), "AwaitingApproval"))
        Assert.DoesNotContain(Toolbar(draft) & "cmdApprove", user.Html)
        TakeStep(user, draft, "cmdApprove")
        Assert.Equal("1,2", History(draft))
        ' A fresh anonymous client still gets the origin text, since nothing was approved.
        Assert.Contains("<p>Rule text</p>", New SiteClient().Get(PageUrl(page(0))))
    End Sub

    <Fact>
    Public Sub Draft_IsACopyOnThePage_SeenOnlyByThoseWhoWorkOnIt_CancelDeletesIt()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Draft rules", "<p>Origin text</p>")
        Wrap(New SiteClient().Login("host", "host"), page(1))
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange")
        Dim draft As Integer = DraftOf(page(1))
        ' The draft must sit on the same tab as its origin and start with the origin's HTML.
        Assert.Equal(page(0), Int("SELECT TabID FROM TabModules WHERE ModuleID = @p0", draft))
        Assert.Equal("<p>Origin text</p>", SiteClient.Sql("SELECT DesktopHtml FROM HtmlText WHERE ModuleID = @p0", draft))
        ' The expected string sorts the two role ids numerically and joins them with commas to
        ' match GROUP_CONCAT ordered by RoleID; for example, ids 2 and 7 give "2,7".
        Assert.Equal(String.Join(",", {RoleId("Subscribers"), RoleId("Workflow Approvers")}.OrderBy(Function(r) r)),
            SiteClient.Sql("SELECT GROUP_CONCAT(RoleID ORDER BY RoleID) FROM ModulePermission WHERE ModuleID = @p0 AND PermissionKey = 'VIEW'", draft))

        EditText(user, page(0), draft, "<p>Draft only</p>")
        Dim visitor As New SiteClient()
        ' An anonymous visitor and the guest user must not see draft text even when asking for the
        ' Draft view, while the user sees the draft in place of the origin.
        Assert.DoesNotContain("Draft only", visitor.Get(PageUrl(page(0), "Draft")))
        Assert.DoesNotContain("Draft only", New SiteClient().Login("guest", "guest").Get(PageUrl(page(0), "Draft")))
        Assert.DoesNotContain("Origin text", user.Get(PageUrl(page(0), "Draft")))
        Assert.Contains("Draft only", user.Html)

        ' Cancel must delete the draft module and unlink it. Its history rows outlive the module,
        ' so History still reads them by the old id.
        TakeStep(user, draft, "cmdCancel")
        Assert.Equal(0, Int("SELECT COUNT(*) FROM Modules WHERE ModuleID = @p0", draft))
        Assert.Equal(-1, DraftOf(page(1)))
        Assert.Equal("1,4", History(draft))
        Assert.Contains("<p>Origin text</p>", visitor.Get(PageUrl(page(0))))
    End Sub

    <Fact>
    Public Sub Submission_IsMailedToEachApprover_AndToNoOneElse()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Notices", "<p>Notice text</p>")
        Wrap(New SiteClient().Login("host", "host"), page(1))
        Dim approvers As Integer = RoleId("Workflow Approvers")
        ' Guest is made an approver for this test only, so the mail must reach both approvers. The
        ' Finally block removes the row because the other tests expect guest to hold no rights.
        SiteClient.Sql("INSERT INTO UserRoles (UserID, RoleID) SELECT UserID, @p0 FROM Users WHERE Username = 'guest'", approvers)
        Try
            Dim user As SiteClient = New SiteClient().Login("user", "user")
            user.Get(PageUrl(page(0)))
            TakeStep(user, page(1), "cmdChange")
            Dim draft As Integer = DraftOf(page(1))
            ' A snapshot of the mail files taken before the submit, so that MailedTo counts only
            ' mails written by it.
            Dim mails As HashSet(Of String) = MailFiles()
            user.Get(PageUrl(page(0), "Draft"))
            TakeStep(user, draft, "cmdSubmit")
            ' MailedTo sorts the recipients. The submitter is not an approver and must not appear.
            Assert.Equal(New String() {"admin@localhost", "guest@localhost"}, MailedTo(mails))
        Finally
            SiteClient.Sql("DELETE FROM UserRoles WHERE RoleID = @p0 AND UserID = (SELECT UserID FROM Users WHERE Username = 'guest')", approvers)
        End Try
    End Sub

    <Fact>
    Public Sub CategoryFilter_ACategoryOfNoRoleIsOpenToAll_OneGivenToARoleOnlyToItsMembers_TheHostSeesEvery()
        GiveRights()
        ' A random suffix keeps names distinct across runs, because the categories are never
        ' deleted.
        Dim open As String = "Open " & Guid.NewGuid().ToString("N").Substring(0, 6), closed As String = "Closed " & Guid.NewGuid().ToString("N").Substring(0, 6)
        NewCategory(open)
        Dim closedId As Integer = NewCategory(closed)
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        UseBlogCategories(host)
        Dim page As Integer() = NewHtmlModule("Category rules", "<p>Category rules</p>")
        Wrap(host, page(1))
        SetWrapper(host, page, "chkIsCategoriesEnabled")
        host.Get("/Default.aspx?tabid=" & Console(0) & "&mid=" & Console(1) & "&ctl=CatPerm&CatId=" & closedId)
        ' Finds the role checkbox labelled Subscribers and captures its field name and index.
        ' Posting the name with the index as value ticks only that role for the closed category.
        Dim box As Match = Regex.Match(host.Html, "name=""([^""]*chkRoles\$(\d+))""[^>]*/><label[^>]*>Subscribers<")
        host.Submit("ctr" & Console(1) & "$EditCategoriesPermissions$lnkUpdate", New Dictionary(Of String, String) From {{box.Groups(1).Value, box.Groups(2).Value}}, False)

        Dim edit As String = "/Default.aspx?tabid=" & page(0) & "&ctl=Edit&mid=" & page(1)
        ' Lists which of the two category names appear as options in the wrapped module's edit
        ' control for a given client.
        Dim offered As Func(Of SiteClient, String()) = Function(c) {open, closed}.Where(Function(n) c.Get(edit).Contains(">" & n & "</option>")).ToArray()
        ' The closed category belongs only to Subscribers, so guest sees just the open one. The
        ' user sees both, and so does host, who is not a Subscriber.
        Assert.Equal({open}, offered(New SiteClient().Login("guest", "guest")))
        Assert.Equal({open, closed}, offered(New SiteClient().Login("user", "user")))
        Assert.Equal({open, closed}, offered(host))
    End Sub

    <Fact>
    Public Sub PostBackFilters_TransformInTheirOrder_OnlyForTheirModuleDefinitionAndControlKey()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Filter rules", "<p>Filter rules</p>")
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Wrap(host, page(1))
        Dim control As String = "ctr" & page(1) & "$ModuleWrapper$EditHtml$txtDesktopHTML"
        Dim filter As Func(Of String, String, String, String, String) = Function(definition, key, pattern, replacement) _
            "<FilterInfo><Expression><TransformList><TransformInfo><Pattern>" & pattern & "</Pattern><Replacement>" & replacement & "</Replacement></TransformInfo></TransformList></Expression>" &
            "<Modules><FilterModuleInfo><FriendlyName>" & definition & "</FriendlyName><Keys><FilterKeyInfo><Key>" & key & "</Key><WebControls><FilterControlInfo><ControlId>" & control & "</ControlId></FilterControlInfo></WebControls></FilterKeyInfo></Keys></FilterModuleInfo></Modules></FilterInfo>"
        ' The first two filters match Text/HTML and the Edit key, and run in order: "xy" becomes
        ' "yy" and then "zz". The LiveTabs filter and the filter with an empty key would turn z
        ' into "!" or "?", so a stored "zz" shows that both were skipped.
        Dim filters As String = "<PostBackFilters>" & filter("Text/HTML", "Edit", "x", "y") & filter("Text/HTML", "Edit", "y", "z") &
            filter("LiveTabs", "Edit", "z", "!") & filter("Text/HTML", "", "z", "?") & "</PostBackFilters>"
        ' The current setting is kept so the Finally block can restore it, and the row is replaced
        ' rather than updated.
        Dim saved As Object = SiteClient.Sql("SELECT SettingValue FROM PortalSettings WHERE PortalID = 0 AND SettingName = 'WorkflowSettings'")
        SiteClient.Sql("DELETE FROM PortalSettings WHERE PortalID = 0 AND SettingName = 'WorkflowSettings'")
        SiteClient.Sql("INSERT INTO PortalSettings (PortalID, SettingName, SettingValue) VALUES (0, 'WorkflowSettings', @p0)",
            If(saved Is Nothing, "<WorkflowSettings><FilteringSettings>" & filters & "</FilteringSettings></WorkflowSettings>",
               Regex.Replace(Convert.ToString(saved), "<PostBackFilters\s*/>|<PostBackFilters>.*</PostBackFilters>", filters.Replace("$", "$$"), RegexOptions.Singleline)))
        Try
            EditText(host, page(0), page(1), "xy")
            Assert.Equal("zz", SiteClient.Sql("SELECT DesktopHtml FROM HtmlText WHERE ModuleID = @p0", page(1)))
        Finally
            SiteClient.Sql("DELETE FROM PortalSettings WHERE PortalID = 0 AND SettingName = 'WorkflowSettings'")
            If saved IsNot Nothing Then SiteClient.Sql("INSERT INTO PortalSettings (PortalID, SettingName, SettingValue) VALUES (0, 'WorkflowSettings', @p0)", saved)
        End Try
    End Sub

    <Fact>
    Public Sub ApprovalList_HoldsTheContentsAwaitingApproval_NotDraftsNorPublishedOnes()
        GiveRights()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        Dim pages As New List(Of Integer())
        For Each title As String In {"Published only", "Drafted only", "Submitted"}
            Dim page As Integer() = NewHtmlModule(title, "<p>" & title & "</p>")
            Wrap(host, page(1))
            pages.Add(page)
        Next
        ' Skip(1) leaves the first page without a draft. The other two get drafts, and only the
        ' third draft is submitted.
        For Each page As Integer() In pages.Skip(1)
            user.Get(PageUrl(page(0)))
            TakeStep(user, page(1), "cmdChange")
        Next
        user.Get(PageUrl(pages(2)(0), "Draft"))
        TakeStep(user, DraftOf(pages(2)(1)), "cmdSubmit")

        Dim listed As String = host.Get("/Default.aspx?tabid=" & Console(0) & "&ctl=ApproveContents&mid=" & Console(1))
        ' Module ids are read from the values of the list's hidden ctlModuleId fields.
        Dim ids As String() = Regex.Matches(listed, "ctlModuleId""[^>]*value=""(\d+)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Contains(DraftOf(pages(2)(1)).ToString, ids)
        ' Neither the unsubmitted draft, nor an origin with no draft, nor the origin of the
        ' submitted draft may be listed; only the submitted draft copy may appear.
        Assert.DoesNotContain(DraftOf(pages(1)(1)).ToString, ids)
        Assert.DoesNotContain(pages(0)(1).ToString, ids)
        Assert.DoesNotContain(pages(2)(1).ToString, ids)
    End Sub

End Class
