Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml
Imports DnnSite.Tests
Imports Xunit

''' <summary>Jobs 10 and 11: the MetaWeblog endpoint, and the host's search index, export and import.</summary>
Public Class ServiceTests
    Private Shared ReadOnly Endpoint As String = "/DesktopModules/DNNArticle/BlogPost.ashx?portalid=0&moduleid=" & List(1)

    Private Shared Function S(ByVal text As String) As String
        Return "<value><string>" & System.Security.SecurityElement.Escape(text) & "</string></value>"
    End Function

    Private Shared Function PostStruct(ByVal title As String, ByVal description As String, ByVal category As String) As String
        Return "<value><struct><member><name>title</name>" & S(title) & "</member><member><name>description</name>" & S(description) & "</member>" &
            "<member><name>categories</name><value><array><data>" & S(category) & "</data></array></value></member></struct></value>"
    End Function

    ''' <summary>Sends a methodCall as a blog client does and returns the methodResponse.</summary>
    Private Shared Function Rpc(ByVal method As String, ByVal ParamArray values As String()) As XmlDocument
        Dim body As String = "<?xml version=""1.0""?><methodCall><methodName>" & method & "</methodName><params>" & String.Join("", values.Select(Function(v) "<param>" & v & "</param>")) & "</params></methodCall>"
        Dim response As New XmlDocument()
        response.LoadXml(New SiteClient().Post(Endpoint, "text/xml", Encoding.UTF8.GetBytes(body)))
        Return response
    End Function

    Private Shared Function Member(ByVal response As XmlDocument, ByVal name As String) As String
        Dim n As XmlNode = response.SelectSingleNode("//member[name='" & name & "']/value")
        Return If(n Is Nothing, Nothing, n.InnerText)
    End Function

    Private Shared Function Fault(ByVal response As XmlDocument) As String
        Dim n As XmlNode = response.SelectSingleNode("/methodResponse/fault//member[name='faultString']/value")
        Return If(n Is Nothing, Nothing, n.InnerText)
    End Function

    ''' <summary>Gives Registered Users the add right on the article module; returns the row to take back.</summary>
    Private Shared Function GrantAdd() As Integer
        Return CInt(SiteClient.Sql("INSERT INTO ModulePermission (ModuleID, PermissionKey, RoleID, PermissionID, AllowAccess, UserID) SELECT @p0, 'ADDARTICLE', 1, PermissionID, 1, -1 FROM Permission WHERE PermissionCode = 'MODULE_DNNArticle' AND PermissionKey = 'ADDARTICLE'; SELECT LAST_INSERT_ID()", List(1)))
    End Function

    <Fact>
    Public Sub MetaWeblog_AClientListsBlogsAndCategoriesPostsEditsReadsUploadsAndDeletes()
        Dim cat As String = Unique("Blogged")
        Dim catId As Integer = NewCategory(cat)
        Dim granted As Integer = GrantAdd()
        Try
            Dim blogs As XmlDocument = Rpc("blogger.getUsersBlogs", S("key"), S("user"), S("user"))
            Assert.Equal(List(1).ToString, Member(blogs, "blogid"))
            Dim categories As XmlDocument = Rpc("metaWeblog.getCategories", S(List(1).ToString), S("user"), S("user"))
            Dim entry As String = categories.SelectNodes("//member[name='description']/value").Cast(Of XmlNode)().Select(Function(n) n.InnerText).First(Function(t) t.EndsWith(cat))
            Assert.StartsWith(catId & " ", entry)

            Dim title As String = Unique("Written offline")
            Dim id As String = Rpc("metaWeblog.newPost", S(List(1).ToString), S("user"), S("user"), PostStruct(title, "<p>Intro</p><!--more--><p>Body</p>", entry), "<value><boolean>1</boolean></value>").SelectSingleNode("//params/param/value").InnerText
            Assert.Equal(title, CStr(SiteClient.Sql("SELECT Title FROM RALRORA_DNNArticle WHERE ItemID = @p0 AND ModuleID = @p1 AND CreatedByUser = 3", CInt(id), List(1))))
            Assert.Equal("1", Rpc("metaWeblog.editPost", S(id), S("user"), S("user"), PostStruct(title & " edited", "<p>New intro</p><!--more--><p>New body</p>", entry), "<value><boolean>1</boolean></value>").SelectSingleNode("//params/param/value").InnerText)
            Dim post As XmlDocument = Rpc("metaWeblog.getPost", S(id), S("user"), S("user"))
            Assert.Equal(title & " edited", Member(post, "title"))
            Assert.Equal("<p>New intro</p>", Member(post, "description"))
            Assert.Equal("<p>New body</p>", Member(post, "mt_text_more"))
            Assert.Equal(entry, post.SelectSingleNode("//member[name='categories']//string").InnerText)

            Dim gif As Byte() = Convert.FromBase64String("R0lGODlhAQABAIAAAAAAAP///yH5BAEAAAAALAAAAAABAAEAAAIBRAA7")
            Dim media As XmlDocument = Rpc("metaWeblog.newMediaObject", S(List(1).ToString), S("user"), S("user"),
                "<value><struct><member><name>name</name>" & S("shots/dot " & id & ".gif") & "</member><member><name>bits</name><value><base64>" & Convert.ToBase64String(gif) & "</base64></value></member></struct></value>")
            Dim image As New SiteClient()
            image.Get(Member(media, "url"))
            Assert.Equal(gif, image.Body)

            Assert.Equal("1", Rpc("blogger.deletePost", S("key"), S(id), S("user"), S("user"), "<value><boolean>1</boolean></value>").SelectSingleNode("//params/param/value").InnerText)
            Assert.Equal(0L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle WHERE ItemID = @p0", CInt(id))))

            ' a draft (publish false) stays unapproved where articles are approved at once, until it is published
            Setting(List(1), "AutoApprove", "True")
            Dim draft As String = Rpc("metaWeblog.newPost", S(List(1).ToString), S("user"), S("user"), PostStruct(Unique("Draft"), "<p>Not yet</p>", entry), "<value><boolean>0</boolean></value>").SelectSingleNode("//params/param/value").InnerText
            Assert.False(CBool(SiteClient.Sql("SELECT IsApproved FROM RALRORA_DNNArticle WHERE ItemID = @p0", CInt(draft))))
            Rpc("metaWeblog.editPost", S(draft), S("user"), S("user"), PostStruct(Unique("Draft"), "<p>Still not</p>", entry), "<value><boolean>0</boolean></value>")
            Assert.False(CBool(SiteClient.Sql("SELECT IsApproved FROM RALRORA_DNNArticle WHERE ItemID = @p0", CInt(draft))))
            Rpc("metaWeblog.editPost", S(draft), S("user"), S("user"), PostStruct(Unique("Published"), "<p>Now</p>", entry), "<value><boolean>1</boolean></value>")
            Assert.True(CBool(SiteClient.Sql("SELECT IsApproved FROM RALRORA_DNNArticle WHERE ItemID = @p0", CInt(draft))))
            Rpc("blogger.deletePost", S("key"), S(draft), S("user"), S("user"), "<value><boolean>1</boolean></value>")
        Finally
            ClearSetting(List(1), "AutoApprove")
            SiteClient.Sql("DELETE FROM ModulePermission WHERE ModulePermissionID = @p0", granted)
        End Try
    End Sub

    <Fact>
    Public Sub MetaWeblog_FaultsForAWrongPasswordAMissingPostAndAFileTypeNotAllowed_NoBlogWithoutTheRight()
        Assert.NotNull(Fault(Rpc("blogger.getUsersBlogs", S("key"), S("user"), S("wrong"))))
        Assert.NotNull(Fault(Rpc("metaWeblog.newPost", S(List(1).ToString), S("nobody"), S("user"), PostStruct("x", "y", "1 x"), "<value><boolean>1</boolean></value>")))
        Assert.Equal("There was an error retrieving this item.", Fault(Rpc("metaWeblog.getPost", S("999999"), S("user"), S("user"))))
        Assert.StartsWith("File evil.exe refused.", Fault(Rpc("metaWeblog.newMediaObject", S(List(1).ToString), S("user"), S("user"),
            "<value><struct><member><name>name</name>" & S("evil.exe") & "</member><member><name>bits</name><value><base64>TVo=</base64></value></member></struct></value>")))
        ' a user without the add, approve or author right has no blog here
        Dim blogs As XmlDocument = Rpc("blogger.getUsersBlogs", S("key"), S("guest"), S("guest"))
        Assert.Null(Fault(blogs))
        Assert.Null(Member(blogs, "blogid"))
    End Sub

    <Fact>
    Public Sub Search_IndexesTheArticlesWithTheirTranslations()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Indexed")
        NewCategory(cat)
        Dim title As String = Unique("Found")
        Dim id As Integer = AddArticle(host, title, {cat})
        Dim translated As String = Unique("Trouve")
        SiteClient.Sql("CALL RALRORA_AddDNNArticleLanguage(@p0, '<p>Texte</p>', 1, NOW(), @p1, '<p>Resume</p>', '', '', '', '', 'fr-FR', 1)", id, translated)
        host.Get("/Host.aspx")
        host.Submit("cmdIndex")
        Assert.Contains("DNNArticle - " & title, host.Html)
        Assert.Contains("DNNArticle - " & translated, host.Html)
        Assert.Equal(1L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM SearchItem WHERE ModuleId = @p0 AND SearchKey = @p1", List(1), id & "-fr-FR")))
    End Sub

    <Fact>
    Public Sub ExportImport_BringsCategoriesArticlesTagsExtraFieldsAndPagesIntoANewInstance()
        Dim host As SiteClient = New SiteClient().Login("host", "host")
        Dim cat As String = Unique("Exported")
        NewCategory(cat)
        Dim tag As String = "tag" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim saved As List(Of String()) = SaveSettings(List(1))
        Setting(List(1), "TagEnter", "2")
        Dim title As String = Unique("Carried")
        Dim id As Integer = AddArticle(host, title, {cat}, New Dictionary(Of String, String) From {{"ats$inputtxt", tag}})
        RestoreSettings(List(1), saved)
        SiteClient.Sql("CALL RALRORA_AddDNNArticlePage(@p0, '<p>Second page</p>', 1, @p1)", id, title & " page")
        SiteClient.Sql("UPDATE RALRORA_DNNArticle SET PublishDate = TIMESTAMP(CURDATE(), '10:30:00') WHERE ItemID = @p0", id)
        Dim field As String = Unique("Field")
        SiteClient.Sql("CALL RALRORA_ExtraFieldAdd(@p0, @p1, 'TextBox', 9)", List(1), "<MyTextBoxType><Tag>" & field & "</Tag><Title>" & field & "</Title></MyTextBoxType>")
        Dim tabId As Integer = CInt(SiteClient.Sql("INSERT INTO Tabs (PortalID, TabName, TabOrder) VALUES (0, @p0, 60); SELECT LAST_INSERT_ID()", Unique("Imported")))
        Dim target As Integer = CInt(SiteClient.Sql("INSERT INTO Modules (ModuleDefID, PortalID) SELECT ModuleDefID, 0 FROM ModuleDefinitions WHERE FriendlyName = 'DNNArticle'; SELECT LAST_INSERT_ID()"))
        SiteClient.Sql("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@p0, @p1, 'Imported articles', 'ContentPane', 1)", tabId, target)

        host.Get("/Host.aspx")
        host.Submit("cmdExport", New Dictionary(Of String, String) From {{"ddlModules", List(1).ToString}})
        Assert.Contains(HttpUtility.HtmlEncode(title), host.Html)
        host.Submit("cmdImport", New Dictionary(Of String, String) From {{"ddlModules", target.ToString}})
        Assert.Contains("Imported.", host.Html)

        Dim newId As Integer = CInt(SiteClient.Sql("SELECT ItemID FROM RALRORA_DNNArticle WHERE ModuleID = @p0 AND Title = @p1", target, title))
        Assert.Equal(cat, CStr(SiteClient.Sql("SELECT c.Title FROM RALRORA_DNNArticleAssignedCategories a JOIN RALRORA_DNNArticleCategory c ON c.ItemID = a.CategoryID WHERE a.ArticleID = @p0 AND c.ModuleID = @p1", newId, target)))
        Assert.Equal(tag, CStr(SiteClient.Sql("SELECT t.Tag FROM RALRORA_DNNArticleTagInArticle a JOIN RALRORA_DNNArticleTag t ON t.ItemId = a.TagID WHERE a.ArticleID = @p0 AND t.ModuleId = @p1", newId, target)))
        Assert.Equal(title & " page", CStr(SiteClient.Sql("SELECT Title FROM RALRORA_DNNArticlePage WHERE ArticleID = @p0", newId)))
        ' the publish date keeps its time of day
        Assert.Equal(Today.AddMinutes(630), CDate(SiteClient.Sql("SELECT PublishDate FROM RALRORA_DNNArticle WHERE ItemID = @p0", newId)))
        Assert.Equal(1L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_ExtraField WHERE ModuleID = @p0 AND Content LIKE CONCAT('%', @p1, '%')", target, field)))
        ' each article once
        Assert.Equal(CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle WHERE ModuleID = @p0", List(1))), CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle WHERE ModuleID = @p0", target)))
        ' a module without categories exports no categories, and that export imports too
        SiteClient.Sql("DELETE FROM RALRORA_DNNArticleAssignedCategories WHERE ArticleID = @p0; DELETE FROM RALRORA_DNNArticleCategory WHERE ModuleID = @p1", newId, target)
        Dim empty As Integer = CInt(SiteClient.Sql("INSERT INTO Modules (ModuleDefID, PortalID) SELECT ModuleDefID, 0 FROM ModuleDefinitions WHERE FriendlyName = 'DNNArticle'; SELECT LAST_INSERT_ID()"))
        SiteClient.Sql("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@p0, @p1, 'No categories', 'ContentPane', 2)", tabId, empty)
        host.Get("/Host.aspx")
        host.Submit("cmdExport", New Dictionary(Of String, String) From {{"ddlModules", target.ToString}})
        host.Submit("cmdImport", New Dictionary(Of String, String) From {{"ddlModules", empty.ToString}})
        Assert.Contains("Imported.", host.Html)
        Assert.Equal(1L, CLng(SiteClient.Sql("SELECT COUNT(*) FROM RALRORA_DNNArticle WHERE ModuleID = @p0 AND Title = @p1", empty, title)))
    End Sub
End Class
