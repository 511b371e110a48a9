Imports System.Text.RegularExpressions
Imports System.Web
Imports DnnSite.Tests
Imports Xunit

''' <summary>The management screens: the bulk list, categories, personal lists, comment management, tags and extra fields.</summary>
Public Class ManageTests
    ''' <summary>
    ''' Reads the article's approval flag straight from the database, so the bulk actions are
    ''' checked by their effect and not by the page.
    ''' </summary>
    Private Shared Function Approved(ByVal id As Integer) As Boolean
        Return CBool(SiteClient.Sql("SELECT IsApproved FROM RALRORA_DNNArticle WHERE ItemID = @p0", id))
    End Function

    ''' <summary>The bulk list's check box of an article.</summary>
    Private Shared Function ItemBox(ByVal html As String, ByVal id As Integer) As String
        ' Finds the check box name of the bulk-list row whose ID label holds this article id. If
        ' no row matches, it returns an empty string.
        Return Regex.Match(html, "name=""([^""]*chkItem)"" /> <span id=""[^""]*lbID_\d+"">" & id & "</span>").Groups(1).Value
    End Function

    Private Shared Function Category(ByVal title As String) As Integer
        ' Titles come from Unique, so the lookup by title is expected to find exactly this
        ' category.
        Return CInt(SiteClient.Sql("SELECT ItemID FROM RALRORA_DNNArticleCategory WHERE Title = @p0", title))
    End Function

    <Fact>
    Public Sub BulkList_FiltersByCategoryApprovesUnapprovesAndDeletes()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim q As String = Prefix(List(1), "DNNArticleList")
        Dim catA As String = Unique("Bulk"), catB As String = Unique("Other")
        NewCategory(catA) : NewCategory(catB)
        ' Posting chkApproved as Nothing unticks the box, so both articles in the first category
        ' start unapproved.
        Dim unapproved As New Dictionary(Of String, String) From {{"chkApproved", Nothing}}
        Dim first As String = Unique("One"), second As String = Unique("Two"), elsewhere As String = Unique("Elsewhere")
        Dim firstId As Integer = AddArticle(host, first, {catA}, unapproved)
        Dim secondId As Integer = AddArticle(host, second, {catA}, unapproved)
        AddArticle(host, elsewhere, {catB})
        host.Get(ControlUrl("ArticleList"))
        ' Categories are offered with a "..." prefix on their option text. The value is looked up
        ' by that text and posted to filter the list.
        host.Submit(q & "cboCategory", New Dictionary(Of String, String) From {{q & "cboCategory", host.OptionValue(q & "cboCategory", "..." & catA)}}, False)
        Assert.Contains(first, host.Html)
        Assert.Contains(second, host.Html)
        Assert.DoesNotContain(elsewhere, host.Html)
        ' Both rows are ticked in one post, and a single approve sets both articles.
        host.Submit(q & "cmdApprove", New Dictionary(Of String, String) From {{ItemBox(host.Html, firstId), "on"}, {ItemBox(host.Html, secondId), "on"}}, False)
        Assert.True(Approved(firstId) AndAlso Approved(secondId))
        ' Only the second box is ticked, so unapproving must leave the first article approved.
        host.Submit(q & "cmdUnApprove", New Dictionary(Of String, String) From {{ItemBox(host.Html, secondId), "on"}}, False)
        Assert.True(Approved(firstId))
        Assert.False(Approved(secondId))
        ' After the delete the list stays filtered. The first title is gone, and the second, still
        ' unapproved, is still shown.
        host.Submit(q & "cmdDelete", New Dictionary(Of String, String) From {{ItemBox(host.Html, firstId), "on"}}, False)
        Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle WHERE ItemID = @p0", firstId)))
        Assert.DoesNotContain(first, host.Html)
        Assert.Contains(second, host.Html)
        ' a module without categories lists its articles
        Dim tabId As Integer = CInt(SiteClient.Sql("INSERT INTO Tabs (PortalID, TabName, TabOrder) VALUES (0, @p0, 61); SELECT LAST_INSERT_ID()", Unique("Bare")))
        Dim bare As Integer = CInt(SiteClient.Sql("INSERT INTO Modules (ModuleDefID, PortalID) SELECT ModuleDefID, 0 FROM ModuleDefinitions WHERE FriendlyName = 'DNNArticle'; SELECT LAST_INSERT_ID()"))
        SiteClient.Sql("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@p0, @p1, 'Bare articles', 'ContentPane', 1)", tabId, bare)
        Dim e As String = Prefix(bare, "EditDNNArticle"), lone As String = Unique("Lone")
        ' The editor of the bare module is opened with its own mid, and the article is saved with
        ' a title and content only.
        host.Get("/Default.aspx?tabid=" & tabId & "&ctl=Edit&mid=" & bare)
        host.Submit(e & "cmdUpdate", New Dictionary(Of String, String) From {{e & "txtTitle", lone}, {e & "txtContent", "<p>Alone</p>"}}, False)
        ' The article list of that module must still show the article, although it belongs to no
        ' category.
        Assert.Contains(lone, host.Get("/Default.aspx?tabid=" & tabId & "&ctl=ArticleList&mid=" & bare))
    End Sub

    <Fact>
    Public Sub Categories_AddWithRolesOrderIndentTranslateMoveArticlesAndDelete()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim p As String = Prefix(List(1), "EditCategory"), l As String = Prefix(List(1), "CategoriesList")
        Dim parent As String = Unique("Parent"), subA As String = Unique("SubA"), subB As String = Unique("SubB")
        ' a category seen by registered users only, and two sub-categories
        host.Get(ControlUrl("EditCategory"))
        ' Ticking this box in the permission grid must store "Registered Users;" as the category's
        ' view roles.
        host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "txtTitle", parent}, {p & "ctlPermissions$chk1_0", "on"}}, False)
        Dim parentId As Integer = Category(parent)
        Assert.Equal("Registered Users;", CStr(SiteClient.Sql("SELECT ViewRoles FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0", parentId)))
        For Each title As String In {subA, subB}
            host.Get(ControlUrl("EditCategory"))
            ' Each sub-category is saved with the parent chosen in cboParent, so it is expected at
            ' level 1.
            host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "txtTitle", title}, {p & "cboParent", parentId.ToString}}, False)
        Next
        Dim subAId As Integer = Category(subA), subBId As Integer = Category(subB)
        Assert.Equal(1, CInt(SiteClient.Sql("SELECT Level FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0", subBId)))
        ' After a save the editor returns to the category list. That is why the following posts
        ' use the list's prefix without loading the page first.
        Assert.Contains(ControlUrl("CategoryList"), host.Url)
        ' the second sub-category moves up, then the first (now second) is indented under it
        host.Submit(l & "cmdUp", New Dictionary(Of String, String) From {{l & "lstCategories", subBId.ToString}})
        ' Moving SubB up must give it a smaller view order than SubA.
        Assert.True(CInt(SiteClient.Sql("SELECT ViewOrder FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0", subBId)) < CInt(SiteClient.Sql("SELECT ViewOrder FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0", subAId)))
        ' After the move, SubB comes before SubA. Indenting SubA therefore makes SubB its parent
        ' at level 2.
        host.Submit(l & "cmdRight", New Dictionary(Of String, String) From {{l & "lstCategories", subAId.ToString}})
        Assert.Equal(subBId & "/2", CStr(SiteClient.Sql("SELECT CONCAT(ParentID, '/', Level) FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0", subAId)))
        Assert.Contains("........." & subA & "(" & subAId & ")", host.Html)
        ' a translation of its title
        host.Submit(l & "cmdEdit", New Dictionary(Of String, String) From {{l & "lstCategories", subAId.ToString}})
        ' The add-language link is read from the edit page, and its href is HTML-decoded so that
        ' &amp; becomes a real separator in the address.
        host.Get(HttpUtility.HtmlDecode(Regex.Match(host.Html, "id=""[^""]*lnkAddLanguage""[^>]*href=""([^""]*)""").Groups(1).Value))
        Dim t As String = Prefix(List(1), "CategoryLanguageEdit")
        host.Submit(t & "cmdUpdate", New Dictionary(Of String, String) From {{t & "cboLanguage", "de-DE"}, {t & "txtTitle", "Unterkategorie"}}, False)
        ' After saving, the category's page lists the translation as "language: title".
        Assert.Contains("de-DE: Unterkategorie", host.Html)
        ' a delete posted with another category's entry in the address leaves that entry
        Dim foreign As Integer = CInt(SiteClient.Sql("CALL RALRORA_DNNArticleCategoryLanguageAdd(@p0, 'Oberkategorie', '', 'de-DE')", parentId))
        Dim own As Integer = CInt(SiteClient.Sql("SELECT ItemID FROM RALRORA_DNNArticleCategoryLanguage WHERE CategoryID = @p0", subAId))
        host.Get(ControlUrl("CategoryLanguageEdit", "&ItemId=" & own & "&cid=" & subAId))
        ' The form's address is rewritten so the delete names the parent's entry while cid stays
        ' SubA. The count below must show that the parent's entry survives.
        host.Html = host.Html.Replace("ItemId=" & own & "&", "ItemId=" & foreign & "&")
        host.Submit(t & "cmdDelete")
        Assert.Equal(1L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleCategoryLanguage WHERE ItemID = @p0", foreign)))
        ' its article goes to the parent, then it is deleted
        Dim article As Integer = AddArticle(host, Unique("Moved"), {subA})
        host.Get(ControlUrl("EditCategory", "&ItemID=" & subAId))
        ' Moving the articles sends SubA's article to the parent. The article's assigned category
        ' must then be the parent's id.
        host.Submit(p & "cmdMoveArticles", New Dictionary(Of String, String) From {{p & "cboMoveTo", parentId.ToString}}, False)
        Assert.Equal(parentId, CInt(SiteClient.Sql("SELECT CategoryID FROM RALRORA_DNNArticleAssignedCategories WHERE ArticleID = @p0", article)))
        ' The page after the move still belongs to SubA, so this delete removes SubA itself.
        host.Submit(p & "cmdDelete", Nothing, False)
        Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0", subAId)))
        ' a category can't become the child of its own sub-category
        host.Get(ControlUrl("EditCategory", "&ItemID=" & parentId))
        ' SubB is a child of the parent, so choosing it as the parent's parent must be refused.
        ' The parent's ParentID must stay NULL.
        host.Submit(p & "cmdUpdate", New Dictionary(Of String, String) From {{p & "cboParent", subBId.ToString}}, False)
        Assert.Contains("its own parent", host.Html)
        Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleCategory WHERE ItemID = @p0 AND ParentID IS NOT NULL", parentId)))
    End Sub

    <Fact>
    Public Sub PersonalLists_ShowTheSignedInUsersArticlesAndComments()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Personal")
        NewCategory(cat)
        Dim mine As String = Unique("Mine"), hosts As String = Unique("Hosts")
        Dim mineId As Integer = AddArticle(host, mine, {cat})
        ' Id 3 is the "user" account, as RuleTests shows by checking CreatedByUser after that user
        ' adds an article. The article is also unapproved, so it should appear in the unapproved
        ' list.
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET CreatedByUser = 3, IsApproved = 0 WHERE ItemID = @p0", mineId)
        Dim hostsId As Integer = AddArticle(host, hosts, {cat})
        Dim written As String = Unique("I wrote"), received As String = Unique("On mine")
        ' The user (id 3) comments on the host's article, and account 4 comments on the user's
        ' article. Each personal list should then show exactly one of the two comments.
        NewComment(hostsId, 3, written)
        NewComment(mineId, 4, received)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "EnablePage", "False")
        Try
            Dim user As SiteClient = New SiteClient().Login("user", "user")
            user.Get(ControlUrl("MyArticles"))
            Assert.Contains(mine, user.Html)
            Assert.DoesNotContain(hosts, user.Html)
            user.Get(ControlUrl("MyComments"))
            Assert.Contains(written, user.Html)
            Assert.DoesNotContain(received, user.Html)
            user.Get(ControlUrl("CommentsOfMyArticles"))
            Assert.Contains(received, user.Html)
            Assert.DoesNotContain(written, user.Html)
            ' The unapproved list is checked as the host. It must show only the article unapproved
            ' above.
            host.Get(ControlUrl("UnApprovedArticles"))
            Assert.Contains(mine, host.Html)
            Assert.DoesNotContain(hosts, host.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub CommentManagement_HidesUnhidesAndDeletesTenAPage()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Moderated")
        NewCategory(cat)
        Dim id As Integer = AddArticle(host, Unique("Busy"), {cat})
        Dim marker As String = Unique("Remark")
        ' Twelve comments are numbered #1 to #12 so single ones can be picked out on the page.
        For i As Integer = 1 To 12
            NewComment(id, 3, marker & " #" & i)
        Next
        ' The article's comment counter is set to the twelve rows. Hiding, unhiding and deleting
        ' are then checked as changes from 12.
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET CommentNumber = 12 WHERE ItemID = @p0", id)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "CommentTemplate", "<p>[COMMENT] by [CREATEDBYUSERNAME]</p>")
        Try
            Dim c As String = Prefix(List(1), "CommentManagement")
            host.Get(ControlUrl("CommentManagement"))
            ' The page holds ten delete links, one per comment, so only ten of the twelve are on
            ' the first page.
            Assert.Equal(10, Regex.Matches(host.Html, "cmdDeleteComment&#39;").Count)
            Assert.Contains(marker & " #12 by Test User", host.Html)
            ' The newest comment is shown first, so #12 is on page one and #1 is not. " by" is
            ' part of the text so that #10, #11 and #12 do not match.
            Assert.DoesNotContain(marker & " #1 by", host.Html)
            ' Hiding #11 lowers the counter to 11, and pressing the same link again unhides it and
            ' brings the counter back to 12.
            host.Submit(LinkTarget(host.Html, "cmdHide", marker & " #11"), Nothing, False)
            Assert.Equal(11, CInt(SiteClient.Sql("SELECT CommentNumber FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            host.Submit(LinkTarget(host.Html, "cmdHide", marker & " #11"), Nothing, False)
            Assert.Equal(12, CInt(SiteClient.Sql("SELECT CommentNumber FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            ' Deleting #10 lowers the counter to 11 and removes the row itself.
            host.Submit(LinkTarget(host.Html, "cmdDeleteComment", marker & " #10"), Nothing, False)
            Assert.Equal(11, CInt(SiteClient.Sql("SELECT CommentNumber FROM RALRORA_DNNArticle WHERE ItemID = @p0", id)))
            Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleComment WHERE Comment = @p0", marker & " #10")))
            ' Eleven comments remain, so page one holds #12, #11 and #9 down to #2, and page two
            ' holds only #1.
            host.Submit(c & "MyPageNav$lnkNext", Nothing, False)
            Assert.Contains(marker & " #1 by", host.Html)
            Assert.DoesNotContain(marker & " #12 by", host.Html)
        Finally
            RestoreSettings(List(1), saved)
        End Try
    End Sub

    <Fact>
    Public Sub Tags_AddRenameAndDeleteAnUnusedTag()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim g As String = Prefix(List(1), "TagList")
        Dim tag As String = "tag" & Guid.NewGuid().ToString("N").Substring(0, 8)
        host.Get(ControlUrl("TagList"))
        host.Submit(g & "btAdd", New Dictionary(Of String, String) From {{g & "txtTag", tag}})
        Dim id As Integer = CInt(SiteClient.Sql("SELECT ItemId FROM RALRORA_DNNArticleTag WHERE Tag = @p0", tag))
        Dim row As Integer = TagRow(host.Html, tag)
        ' The grid is switched into edit mode for the tag's row index, so the page then shows a
        ' text box for it.
        PostBack(host, g & "gv", "Edit$" & row)
        Dim box As String = Regex.Match(host.Html, "name=""([^""]*\$txt)""").Groups(1).Value
        ' The Update link's postback target is read from its __doPostBack call with an empty
        ' argument. The new name is posted in the row's text box.
        host.Submit(Regex.Match(host.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">Update<").Groups(1).Value, New Dictionary(Of String, String) From {{box, tag & "x"}}, False)
        Assert.Equal(tag & "x", CStr(SiteClient.Sql("SELECT Tag FROM RALRORA_DNNArticleTag WHERE ItemId = @p0", id)))
        PostBack(host, g & "gv", "Delete$" & TagRow(host.Html, tag & "x"))
        Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticleTag WHERE ItemId = @p0", id)))
        ' The renamed tag starts with the old one, so this one check covers both names.
        Assert.DoesNotContain(tag, host.Html)
    End Sub

    ''' <summary>The row index of a tag in the tag grid.</summary>
    Friend Shared Function TagRow(ByVal html As String, ByVal tag As String) As Integer
        ' The search starts at the first "TagList_gv" on the page, so the html must contain it.
        ' Only rows that open with a <td> cell count, and they are indexed from 0 in page order.
        ' For example, if the third such row holds the tag, the result is 2. It returns -1 when no
        ' first cell equals the tag.
        Dim rows As MatchCollection = Regex.Matches(html.Substring(html.IndexOf("TagList_gv")), "<tr>\s*<td>(.*?)</td>", RegexOptions.Singleline)
        For i As Integer = 0 To rows.Count - 1
            If rows(i).Groups(1).Value = tag Then Return i
        Next
        Return -1
    End Function

    <Fact>
    Public Sub ExtraFields_IntegerListAndHtmlFieldsAreEditedAndShown()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim x As String = Prefix(List(1), "ExtraFieldEdit")
        Dim key As String = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Try
            host.Get(ControlUrl("ExtraFieldEdit"))
            ' Three fields are made, one per type: a number limited to 1 to 900, a drop-down list,
            ' and an HTML box. Each type has its own input names.
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtTag", "pages" & key}, {x & "txtTitle", "Pages"}, {x & "txtMinValue", "1"}, {x & "txtMaxValue", "900"}}, False)
            host.Get(ControlUrl("ExtraFieldEdit"))
            host.Submit(x & "cboType", New Dictionary(Of String, String) From {{x & "cboType", "DropDownList"}}, False)
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtSelectorTag", "size" & key}, {x & "txtSelectorTitle", "Size"}, {x & "txtSelectorValue", "Small,S;Large,L"}}, False)
            host.Get(ControlUrl("ExtraFieldEdit"))
            host.Submit(x & "cboType", New Dictionary(Of String, String) From {{x & "cboType", "HTML"}}, False)
            host.Submit(x & "cmdUpdate", New Dictionary(Of String, String) From {{x & "txtTextBoxTag", "notes" & key}, {x & "txtTextBoxTitle", "Notes"}}, False)
            ' After the last save the field list shows the drop-down field's tag.
            Assert.Contains("size" & key, host.Html)
            Dim ids As New List(Of Integer)
            For Each tag As String In {"pages", "size", "notes"}
                ' The ids are collected in the order pages, size, notes. The posted names and the
                ' delete below use them by that position.
                ids.Add(CInt(SiteClient.Sql("SELECT ItemID FROM RALRORA_ExtraField WHERE ModuleID = @p0 AND Content LIKE @p1", List(1), "%<Tag>" & tag & key & "</Tag>%")))
            Next
            Setting(List(1), "AllowExtraField", "True")
            ' A field appears in a template as its tag in upper case within brackets.
            Setting(List(1), "ViewTemplate", "<p>[TITLE]: [PAGES" & key.ToUpper() & "] [SIZE" & key.ToUpper() & "] [NOTES" & key.ToUpper() & "]</p>")
            Setting(List(1), "ViewTemplateTypeSetting", "2")
            Dim cat As String = Unique("Fielded")
            NewCategory(cat)
            Dim title As String = Unique("Book")
            Dim id As Integer = AddArticle(host, title, {cat}, New Dictionary(Of String, String) From {
                {"myExtraField$ef" & ids(0) & "$txtValue", "320"}, {"myExtraField$ef" & ids(1) & "$cboSelector", "L"}, {"myExtraField$ef" & ids(2) & "$txtContent", "<b>Signed</b>"}})
            host.Get("/Default.aspx?tabid=" & Detail(0) & "&ArticleID=" & id)
            ' The drop-down field shows its stored value "L", not its title, and the HTML field is
            ' written out unescaped.
            Assert.Contains("<p>" & title & ": 320 L <b>Signed</b></p>", host.Html)
            ' a field is deleted on its edit screen
            host.Get(ControlUrl("ExtraFieldEdit", "&ItemId=" & ids(2)))
            host.Submit(x & "cmdDelete", Nothing, False)
            Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_ExtraField WHERE ItemID = @p0", ids(2))))
        Finally
            RestoreSettings(List(1), saved)
            ' Fields are removed even when an assert fails, matched by the key at the end of their
            ' tags.
            SiteClient.Sql("DELETE FROM RALRORA_ExtraField WHERE ModuleID = @p0 AND Content LIKE @p1", List(1), "%" & key & "</Tag>%")
        End Try
    End Sub
End Class
