Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

''' <summary>The rules the jobs rest on: who may add and edit, and the dates the list's T-SQL compares with the database's clock.</summary>
Public Class RuleTests
    Private Shared Function ListUrl(ByVal category As Integer) As String
        ' This address opens the list page for one category, with smid naming the list module.
        Return "/Default.aspx?tabid=" & List(0) & "&smid=" & List(1) & "&ArticleCategory=" & category
    End Function

    Private Shared Function Items(ByVal html As String) As List(Of String)
        ' Collects the titles wrapped as ITEM[...] by the list template and sorts them, so the
        ' comparison does not depend on the list's order.
        Return Regex.Matches(html, "ITEM\[([^\]]*)\]").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).OrderBy(Function(t) t).ToList()
    End Function

    <Fact>
    Public Sub Rights_AddingNeedsTheAddRight_AnAuthorEditsOnlyTheirOwnArticles()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "EditDNNArticle")
        Dim cat As String = Unique("Open")
        NewCategory(cat)
        Dim hostTitle As String = Unique("ByHost")
        Dim hostId As Integer = AddArticle(host, hostTitle, {cat})
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        Dim guest As SiteClient = New SiteClient().Login("guest", "guest")
        ' The module's add-article permission id is looked up, so the grant below can refer to it.
        Dim permissionId As Integer = CInt(SiteClient.Sql("SELECT PermissionID FROM Permission WHERE PermissionCode = 'MODULE_DNNArticle' AND PermissionKey = 'ADDARTICLE'"))
        ' The value starts at -1, so the Finally block deletes nothing if the grant was never
        ' inserted.
        Dim granted As Integer = -1
        Try
            ' without the add right a registered user gets no editor
            user.Get(EditUrl())
            Assert.DoesNotContain(p & "txtTitle", user.Html)

            ' with it (given to Registered Users) the user adds an article and edits it
            granted = CInt(SiteClient.Sql("INSERT INTO ModulePermission (ModuleID, PermissionKey, RoleID, PermissionID, AllowAccess, UserID) VALUES (@p0, 'ADDARTICLE', 1, @p1, 1, -1); SELECT LAST_INSERT_ID()", List(1), permissionId))
            Dim own As String = Unique("ByUser")
            Dim ownId As Integer = AddArticle(user, own, {cat})
            ' The saved article must record the user (id 3) as its author.
            Assert.Equal(3, CInt(SiteClient.Sql("SELECT CreatedByUser FROM RALRORA_DNNArticle WHERE ItemID = @p0", ownId)))
            user.Get(EditUrl(ownId))
            Assert.Contains(p & "txtTitle", user.Html)
            user.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "txtTitle", own & " edited"}}, False)
            Assert.Equal(own & " edited", CStr(SiteClient.Sql("SELECT Title FROM RALRORA_DNNArticle WHERE ItemID = @p0", ownId)))

            ' but not the host's article, and another author (with the add right too) not the user's
            user.Get(EditUrl(hostId))
            Assert.DoesNotContain(p & "txtTitle", user.Html)
            ' The guest account also holds the add right through its role, yet it must not get the
            ' editor for the user's article.
            guest.Get(EditUrl(ownId))
            Assert.DoesNotContain(p & "txtTitle", guest.Html)
            Assert.Equal(hostTitle, CStr(SiteClient.Sql("SELECT Title FROM RALRORA_DNNArticle WHERE ItemID = @p0", hostId)))
        Finally
            If granted > 0 Then SiteClient.Sql("DELETE FROM ModulePermission WHERE ModulePermissionID = @p0", granted)
        End Try
    End Sub

    <Fact>
    Public Sub DisplayTypes_PublishAndExpireDatesAreComparedWithTheDatabaseClock()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Dated")
        Dim catId As Integer = NewCategory(cat)
        Dim current As String = Unique("Current"), expired As String = Unique("Expired"), future As String = Unique("Future")
        AddArticle(host, current, {cat})
        ' The expired article was published ten days ago and expired yesterday. The future one is
        ' published in two days, and the current one expires in five. Every date comes from the
        ' database's NOW().
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET PublishDate = NOW() - INTERVAL 10 DAY, ExpireDate = NOW() - INTERVAL 1 DAY WHERE ItemID = @p0", AddArticle(host, expired, {cat}))
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET PublishDate = NOW() + INTERVAL 2 DAY WHERE ItemID = @p0", AddArticle(host, future, {cat}))
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET ExpireDate = NOW() + INTERVAL 5 DAY WHERE ItemID = @p0", ArticleId(current))
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "template", "<div>ITEM[[TITLE]]</div>")
        Setting(List(1), "TemplateTypeSetting", "2")
        Setting(List(1), "EnablePage", "False")
        Setting(List(1), "CheckPermission", "True")
        Try
            Dim visitor As New SiteClient()
            Dim expected As New Dictionary(Of String, String()) From {
                {"1", {current}}, {"2", {expired}}, {"3", {future}}, {"4", {current, future}}, {"0", {current, expired, future}}}
            For Each kind As KeyValuePair(Of String, String()) In expected
                Setting(List(1), "ShowArticleType", kind.Key)
                visitor.Get(ListUrl(catId))
                ' The list is reloaded for each type, and both sides are sorted before they are
                ' compared.
                Assert.Equal(kind.Value.OrderBy(Function(t) t).ToList(), Items(visitor.Html))
            Next
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub
End Class
