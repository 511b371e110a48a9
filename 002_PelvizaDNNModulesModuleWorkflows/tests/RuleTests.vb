Imports DnnSite.Tests
Imports Xunit

''' <summary>The rules the workflow rests on: which step is open to whom and when, the draft and its origin, the recipients of the notices.</summary>
Public Class RuleTests

    <Fact>
    Public Sub Steps_AreTakenOnlyFromTheirStatus_AndByThoseWithTheRight()
        GiveRights()
        Dim page As Integer() = NewHtmlModule("Rules", "<p>Rule text</p>")
        Wrap(New SiteClient().Login("host", "host"), page(1))
        Dim guest As SiteClient = New SiteClient().Login("guest", "guest")
        guest.Get(PageUrl(page(0)))
        TakeStep(guest, page(1), "cmdChange")
        Assert.Equal(-1, DraftOf(page(1)))

        Dim user As SiteClient = New SiteClient().Login("user", "user")
        user.Get(PageUrl(page(0)))
        TakeStep(user, page(1), "cmdChange")
        Dim draft As Integer = DraftOf(page(1))
        Dim admin As SiteClient = New SiteClient().Login("admin", "admin")
        admin.Get(PageUrl(page(0), "Draft"))
        Assert.DoesNotContain(Toolbar(draft) & "cmdApprove", admin.Html)
        TakeStep(admin, draft, "cmdApprove")
        Assert.Equal("1", History(draft))

        user.Get(PageUrl(page(0), "Draft"))
        TakeStep(user, draft, "cmdSubmit")
        user.Get(PageUrl(page(0), "AwaitingApproval"))
        Assert.DoesNotContain(Toolbar(draft) & "cmdApprove", user.Html)
        TakeStep(user, draft, "cmdApprove")
        Assert.Equal("1,2", History(draft))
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
        Assert.Equal(page(0), Int("SELECT TabID FROM TabModules WHERE ModuleID = @p0", draft))
        Assert.Equal("<p>Origin text</p>", SiteClient.Sql("SELECT DesktopHtml FROM HtmlText WHERE ModuleID = @p0", draft))
        Assert.Equal(String.Join(",", {RoleId("Subscribers"), RoleId("Workflow Approvers")}.OrderBy(Function(r) r)),
            SiteClient.Sql("SELECT GROUP_CONCAT(RoleID ORDER BY RoleID) FROM ModulePermission WHERE ModuleID = @p0 AND PermissionKey = 'VIEW'", draft))

        EditText(user, page(0), draft, "<p>Draft only</p>")
        Dim visitor As New SiteClient()
        Assert.DoesNotContain("Draft only", visitor.Get(PageUrl(page(0), "Draft")))
        Assert.DoesNotContain("Draft only", New SiteClient().Login("guest", "guest").Get(PageUrl(page(0), "Draft")))
        Assert.DoesNotContain("Origin text", user.Get(PageUrl(page(0), "Draft")))
        Assert.Contains("Draft only", user.Html)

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
        SiteClient.Sql("INSERT INTO UserRoles (UserID, RoleID) SELECT UserID, @p0 FROM Users WHERE Username = 'guest'", approvers)
        Try
            Dim user As SiteClient = New SiteClient().Login("user", "user")
            user.Get(PageUrl(page(0)))
            TakeStep(user, page(1), "cmdChange")
            Dim draft As Integer = DraftOf(page(1))
            Dim mails As HashSet(Of String) = MailFiles()
            user.Get(PageUrl(page(0), "Draft"))
            TakeStep(user, draft, "cmdSubmit")
            Assert.Equal(New String() {"admin@localhost", "guest@localhost"}, MailedTo(mails))
        Finally
            SiteClient.Sql("DELETE FROM UserRoles WHERE RoleID = @p0 AND UserID = (SELECT UserID FROM Users WHERE Username = 'guest')", approvers)
        End Try
    End Sub

End Class
