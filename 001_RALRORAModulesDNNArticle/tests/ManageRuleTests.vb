Imports System.Text.RegularExpressions
Imports DnnSite.Tests
Imports Xunit

''' <summary>The rules the management screens rest on: who may open them, category levels, tags in use, extra-field values and the comment mail switch.</summary>
Public Class ManageRuleTests
    Private Shared Function SubCategory(ByVal title As String, ByVal parentId As Integer, ByVal level As Integer, ByVal viewOrder As Integer) As Integer
        Return CInt(SiteClient.Sql("CALL RALRORA_DNNArticleCategoryAdd(@p0, '', @p1, @p1, @p4, NOW(), '1', @p2, @p3, NULL, 0, 0, NULL, NULL, NULL, NULL)", List(1), title, parentId, level, viewOrder))
    End Function

    ''' <summary>
    ''' Reads a category's position as "parent/level", with -1 standing for a NULL parent. For
    ''' example, a category under ItemID 12 at level 1 gives "12/1". The tests below compare it with
    ''' the ids they created.
    ''' </summary>
    Private Shared Function Place(ByVal id As Integer) As String
        Return CStr(SiteClient.Sql("SELECT CONCAT(IFNULL(ParentID, -1), '/', Level) FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0", id))
    End Function

    <Fact>
    Public Sub Gates_ManagementNeedsEditOrItsRole_UnapprovedArticlesNeedTheApproveRight()
        Dim user As SiteClient = New SiteClient().Login("user", "user")
        ' These eight control keys cover every management screen. The same list is checked twice:
        ' once without any right and once with all of them.
        Dim screens As String() = {"ArticleList", "CategoryList", "EditCategory", "TagList", "ExtraFieldList", "ExtraFieldEdit", "CommentManagement", "UnApprovedArticles"}
        ' Without a role or right, each request has to end on an address with no ctl= in it. That
        ' shows the screen sent the user away instead of rendering.
        For Each key As String In screens
            user.Get(ControlUrl(key))
            Assert.DoesNotContain("ctl=", user.Url)
        Next
        ' The settings are saved before the role lists change, so the Finally block can put them
        ' back whether or not the asserts pass.
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "ContentManagementRoles", "Subscribers;")
        Setting(List(1), "ApproveCommentRoles", "Subscribers;")
        ' The returned id is the new ModulePermission row. It is deleted in the Finally block so
        ' the user loses the approve right again.
        Dim granted As Integer = Grant("APPROVEARTICLE", 2)
        Try
            For Each key As String In screens
                user.Get(ControlUrl(key))
                ' Both checks are needed. The address must keep the screen's key, and the page
                ' must contain an element id starting with "ctr" plus this module's id, which
                ' shows the module's own control rendered.
                Assert.Contains("ctl=" & key, user.Url)
                Assert.Contains("id=""ctr" & List(1) & "_", user.Html)
            Next
        Finally
            SiteClient.Sql("DELETE FROM ModulePermission WHERE ModulePermissionID = @p0", granted)
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub CategoryLevels_IndentNeedsAPreviousSibling_OutdentTakesTheParentsPlace_SubCategoriesFollow()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        ' This is the id prefix of the categories list control. It names both the buttons and the
        ' list box whose selected value picks the category to move.
        Dim l As String = Prefix(List(1), "CategoriesList")
        ' The tree is Top with First (view order 0) and Second (view order 10) under it, and Leaf
        ' under Second at level 2. First therefore has no earlier sibling, and Second has First.
        Dim top As Integer = NewCategory(Unique("Top"))
        Dim first As Integer = SubCategory(Unique("First"), top, 1, 0)
        Dim second As Integer = SubCategory(Unique("Second"), top, 1, 10)
        Dim leaf As Integer = SubCategory(Unique("Leaf"), second, 2, 0)
        host.Get(ControlUrl("CategoryList"))
        ' Indenting First changes nothing, because it has no earlier sibling to become its parent.
        ' It stays "Top/1".
        host.Submit(l & "cmdRight", New Dictionary(Of String, String) From {{l & "lstCategories", first.ToString}})
        Assert.Equal(top & "/1", Place(first))
        ' Indenting Second makes First, its earlier sibling, the new parent at level 2. Leaf moves
        ' down with it from level 2 to 3, so sub-categories keep their offset.
        host.Submit(l & "cmdRight", New Dictionary(Of String, String) From {{l & "lstCategories", second.ToString}})
        Assert.Equal(first & "/2", Place(second))
        Assert.Equal(second & "/3", Place(leaf))
        ' Outdenting Second gives it its parent's place: the parent becomes Top and the level 1.
        ' Leaf follows back to level 2.
        host.Submit(l & "cmdLeft", New Dictionary(Of String, String) From {{l & "lstCategories", second.ToString}})
        Assert.Equal(top & "/1", Place(second))
        Assert.Equal(second & "/2", Place(leaf))
        ' with translations on, a sub-category's translated title is indented by its level
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "EnableMultiLanguage", "True")
        Setting(List(1), "DefaultLanguage", "de-DE")
        ' The translation is added for en-US, not for the default language de-DE. The list is then
        ' expected to show this translated title in place of Leaf's own.
        SiteClient.Sql("CALL RALRORA_DNNArticleCategoryLanguageAdd(@p0, 'Translated leaf', '', 'en-US')", leaf)
        Try
            host.Get(ControlUrl("CategoryList"))
            ' Leaf is at level 2 at this point, and the entry has the same nine-dot and "(id)"
            ' form as an untranslated level-2 category in ManageTests.
            Assert.Contains(".........Translated leaf(" & leaf & ")", host.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub Tags_ATagAnArticleUsesIsNotDeleted()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim g As String = Prefix(List(1), "TagList")
        Dim cat As String = Unique("Labelled")
        NewCategory(cat)
        ' Eight hex characters from a new Guid keep the tag unique between runs. The count at the
        ' end can then only see this test's row.
        Dim tag As String = "used" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        ' The tag-entry setting is changed only while the article is saved and is restored right
        ' after. Everything that follows runs with the module's usual settings.
        Setting(List(1), "TagEnter", "2")
        Try
            AddArticle(host, Unique("Tagged"), {cat}, New Dictionary(Of String, String) From {{"ats$inputtxt", tag}})
        Finally
            RestoreSettings(List(1), saved)
        End Try
        host.Get(ControlUrl("TagList"))
        ' The delete is posted to the grid as "Delete$" plus the tag's row index, and the index
        ' comes from ManageTests.TagRow.
        PostBack(host, g & "gv", "Delete$" & ManageTests.TagRow(host.Html, tag))
        Assert.Contains("is used by articles", host.Html)
        ' The refusal must both show its message and leave exactly one row for the tag.
        Assert.Equal(1L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleTag WHERE Tag = @p0", tag)))
    End Sub

    <Fact>
    Public Sub ExtraFields_BadRangesAndTakenTagsAreRefused_ValuesAreKeptAsFieldXml()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim x As String = Prefix(List(1), "ExtraFieldEdit")
        ' A six-character key is shared by every tag this test creates. The cleanup in Finally
        ' deletes all fields whose tag ends with it.
        Dim key As String = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The count is re-queried on each call. Comparing it before and after the refused saves
        ' shows that nothing was written.
        Dim count As Func(Of Long) = Function() CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_ExtraField WHERE ModuleID = @p0", List(1)))
        Dim before As Long = count()
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Try
            host.Get(ControlUrl("ExtraFieldEdit"))
            ' A minimum of 10 with a maximum of 1 must be refused before anything is stored.
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtTag", "n" & key}, {x & "txtTitle", "N"}, {x & "txtMinValue", "10"}, {x & "txtMaxValue", "1"}}, False)
            Assert.Contains("The minimum is greater than the maximum.", host.Html)
            ' Only the fields that change from the previous attempt are named. A range of 1 to 10
            ' is now valid, but a default of 50 lies outside it.
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtMinValue", "1"}, {x & "txtMaxValue", "10"}, {x & "txtDefaultValue", "50"}}, False)
            Assert.Contains("The default value is outside the range.", host.Html)
            ' Neither refused attempt may have added a row.
            Assert.Equal(before, count())
            ' A default of 5 is inside 1 to 10, so this save succeeds and produces the first of
            ' the two new fields.
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtDefaultValue", "5"}}, False)
            host.Get(ControlUrl("ExtraFieldEdit"))
            ' Changing the type is posted back on its own first, so the page shows the drop-down
            ' field's own selector boxes before they are filled.
            host.Submit(x & "cboType", New Dictionary(Of String, String) From {{x & "cboType", "DropDownList"}}, False)
            ' "N" plus the key in upper case differs from the saved "n" plus the key only by case.
            ' The refusal shows that tags are compared without regard to case.
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtSelectorTag", "N" & key.ToUpper()}, {x & "txtSelectorTitle", "Taken"}, {x & "txtSelectorValue", "A,a"}}, False)
            Assert.Contains("Another field already uses the tag", host.Html)
            ' The value list is pairs of "Title,Value" separated by semicolons. Here that gives an
            ' option "Large" whose value is "L", which the last assert expects.
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtSelectorTag", "d" & key}, {x & "txtSelectorTitle", "Choice"}, {x & "txtSelectorValue", "Small,S;Large,L"}}, False)
            Assert.Equal(before + 2, count())
            ' the editor keeps the values as the XML of the fields, and reads them back
            Dim number As Integer = CInt(SiteClient.Sql("SELECT ItemID FROM RALRORA_ExtraField WHERE Content LIKE @p0", "%<Tag>n" & key & "</Tag>%"))
            Dim choice As Integer = CInt(SiteClient.Sql("SELECT ItemID FROM RALRORA_ExtraField WHERE Content LIKE @p0", "%<Tag>d" & key & "</Tag>%"))
            Setting(List(1), "AllowExtraField", "True")
            Dim cat As String = Unique("Measured")
            NewCategory(cat)
            Dim id As Integer = AddArticle(host, Unique("Measure"), {cat}, New Dictionary(Of String, String) From {
                {"myExtraField$ef" & number & "$txtValue", "7"}, {"myExtraField$ef" & choice & "$cboSelector", "L"}})
            Dim xml As String = CStr(SiteClient.Sql("SELECT ExtraFields FROM RALRORA_DNNArticle WHERE ItemID = @p0", id))
            ' The article keeps its field values as one XML document with the tag and value of
            ' each field. For example, this article's entry for the number field holds
            ' <Val>7</Val>.
            Assert.Matches("<ArrayOfExtraFieldInfo[\s\S]*<Tag>n" & key & "</Tag>[\s\S]*<Val>7</Val>", xml)
            Assert.Matches("<SelectedValue>L</SelectedValue>", xml)
            host.Get(EditUrl(id))
            ' Either attribute order of the input tag is accepted, so the check holds no matter
            ' how the attributes are rendered.
            Assert.Matches("name=""[^""]*ef" & number & "\$txtValue""[^>]*value=""7""|value=""7""[^>]*name=""[^""]*ef" & number & "\$txtValue""", host.Html)
            Assert.Matches("<option selected=""selected"" value=""L"">Large</option>", host.Html)
        Finally
            RestoreSettings(List(1), saved)
            ' Fields are removed even when an assert fails, because every tag of this test ends
            ' with the key.
            SiteClient.Sql("DELETE FROM RALRORA_ExtraField WHERE ModuleID = @p0 AND Content LIKE @p1", List(1), "%" & key & "</Tag>%")
        End Try
    End Sub

    <Fact>
    Public Sub CommentMail_TheSwitchForTheAuthorIsSavedAndHonoured()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Quiet")
        NewCategory(cat)
        Dim id As Integer = AddArticle(host, Unique("Authored"), {cat})
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Try
            Dim p As String = "ModuleSettings$"
            ' This is the module's settings page, addressed by the list tab and the list module
            ' id.
            host.Get("/Default.aspx?tabid=" & List(0) & "&ctl=Module&ModuleId=" & List(1))
            ' The mail alert is ticked and the author switch is posted as Nothing, so it arrives
            ' unticked.
            host.Submit("cmdUpdate", New Dictionary(Of String, String) From {
                {p & "chkEnalbeCommentEmailAlert", "on"}, {p & "chkEnalbeCommentEmailAlertToAuthor", Nothing}, {p & "txtCommentEmailAddress", "moderator@localhost"}}, False)
            ' The unticked switch must be stored as the text "False".
            Assert.Equal("False", CStr(SiteClient.Sql("SELECT SettingValue FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = 'EnableCommentEmailAlertToAuthor'", List(1))))
            ' The view template is reduced to the title and the comment control. With captcha off
            ' and comments approved automatically, one post reaches the mail step without other
            ' screens.
            Setting(List(1), "ViewTemplate", "<p>[TITLE]</p>[CTLCOMMENT]")
            Setting(List(1), "ViewTemplateTypeSetting", "2")
            Setting(List(1), "EnableCaptcha", "False")
            Setting(List(1), "AutoApproveComment", "True")
            ' The time is taken before posting, so MailSince only returns mail this comment
            ' caused.
            Dim started As DateTime = DateTime.UtcNow
            Dim user As SiteClient = New SiteClient().Login("user", "user")
            user.Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            ' The comment control's name prefix is read from the page. It is the part of the text
            ' box's name up to and including the last "$" before txtComment.
            Dim c As String = Regex.Match(user.Html, "name=""([^""]*\$)txtComment""").Groups(1).Value
            user.Submit(c & "btnComment", New Dictionary(Of String, String) From {{c & "txtTitle", "Quiet"}, {c & "txtComment", "Not for the author"}})
            ' Only mails containing this comment's text are kept. The moderator must be among the
            ' recipients, and the host, who wrote the article, must not.
            Dim mails As List(Of String) = MailSince(started).Where(Function(m) m.Contains("Not for the author")).ToList()
            Assert.Contains(mails, Function(m) m.Contains("To: moderator@localhost"))
            Assert.DoesNotContain(mails, Function(m) m.Contains("To: host@localhost"))
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub
End Class
