Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports DnnSite.Tests
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Shared steps of the article tests: the pages the installer made, settings, categories and articles.</summary>
Public Module Articles
    Public ReadOnly List As Integer() = SiteClient.PageOf("DNNArticle")
    Public ReadOnly Detail As Integer() = SiteClient.PageOf("ViewDNNArticle")
    Public ReadOnly Tree As Integer() = SiteClient.PageOf("DNNArticleCategory")

    ''' <summary>The form-field prefix of a control of a module (ctr&lt;mid&gt;$&lt;control&gt;$).</summary>
    Public Function Prefix(ByVal moduleId As Integer, ByVal control As String) As String
        Return "ctr" & moduleId & "$" & control & "$"
    End Function

    Public Function Unique(ByVal name As String) As String
        Return name & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Public Sub Setting(ByVal moduleId As Integer, ByVal name As String, ByVal value As String)
        SiteClient.Sql("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, @p1, @p2)", moduleId, name, value)
    End Sub

    Public Sub ClearSetting(ByVal moduleId As Integer, ByVal name As String)
        SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0 AND SettingName = @p1", moduleId, name)
    End Sub

    ''' <summary>A module's settings as they are, to be put back with RestoreSettings.</summary>
    Public Function SaveSettings(ByVal moduleId As Integer) As List(Of String())
        Dim saved As New List(Of String())
        Using c As New MySqlConnector.MySqlConnection(SiteClient.ConnectionString)
            c.Open()
            Dim cmd As New MySqlConnector.MySqlCommand("SELECT SettingName, SettingValue FROM ModuleSettings WHERE ModuleID = @m", c)
            cmd.Parameters.AddWithValue("@m", moduleId)
            Using r As MySqlConnector.MySqlDataReader = cmd.ExecuteReader()
                While r.Read()
                    saved.Add({r.GetString(0), If(r.IsDBNull(1), Nothing, r.GetString(1))})
                End While
            End Using
        End Using
        Return saved
    End Function

    Public Sub RestoreSettings(ByVal moduleId As Integer, ByVal saved As List(Of String()))
        SiteClient.Sql("DELETE FROM ModuleSettings WHERE ModuleID = @p0", moduleId)
        For Each s As String() In saved
            Setting(moduleId, s(0), s(1))
        Next
    End Sub

    ''' <summary>A category of the article module (the category editor is another screen's job).</summary>
    Public Function NewCategory(ByVal title As String, Optional ByVal viewRoles As String = Nothing) As Integer
        Return CInt(SiteClient.Sql("CALL RALRORA_DNNArticleCategoryAdd(@p0, '', @p1, @p1, 0, NOW(), '1', NULL, 0, NULL, 0, 0, NULL, @p2, NULL, NULL)", List(1), title, viewRoles))
    End Function

    Public Function ArticleId(ByVal title As String) As Integer
        Return CInt(SiteClient.Sql("SELECT ItemID FROM RALRORA_DNNArticle WHERE Title = @p0", title))
    End Function

    Public Function EditUrl(Optional ByVal itemId As Integer = -1) As String
        Return "/Default.aspx?tabid=" & List(0) & "&ctl=Edit&mid=" & List(1) & If(itemId > 0, "&ItemID=" & itemId, "")
    End Function

    ''' <summary>The name of the category tree's check box of a category on the edit screen.</summary>
    Public Function CategoryBox(ByVal html As String, ByVal category As String) As String
        Return Regex.Match(html, "name=""(\w+_cs_[\d_]+)"" type=""checkbox""[^>]*/><a[^>]*>" & Regex.Escape(category) & "</a>").Groups(1).Value
    End Function

    ''' <summary>Adds an article on the edit screen with the fields given (names without the control prefix).</summary>
    Public Function AddArticle(ByVal site As SiteClient, ByVal title As String, ByVal categories As String(), Optional ByVal more As IDictionary(Of String, String) = Nothing) As Integer
        Dim p As String = Prefix(List(1), "EditDNNArticle")
        site.Get(EditUrl())
        Dim fields As New Dictionary(Of String, String) From {{p & "txtTitle", title}, {p & "ctlSummary", "Summary of " & title}, {p & "txtContent", "<p>Content of " & title & "</p>"}, {p & "chkApproved", "on"}}
        For Each c As String In categories
            fields(CategoryBox(site.Html, c)) = "on"
        Next
        If more IsNot Nothing Then
            For Each f As KeyValuePair(Of String, String) In more
                fields(p & f.Key) = f.Value
            Next
        End If
        site.Submit(p & "cmdUpdate", fields, False)
        Return ArticleId(title)
    End Function

    ''' <summary>The address of one of the article module's controls by its key.</summary>
    Public Function ControlUrl(ByVal key As String, Optional ByVal more As String = "") As String
        Return "/Default.aspx?tabid=" & List(0) & "&ctl=" & key & "&mid=" & List(1) & more
    End Function

    ''' <summary>A comment on an article (posting one is the comment widget's job).</summary>
    Public Function NewComment(ByVal articleId As Integer, ByVal userId As Integer, ByVal text As String) As Integer
        Return CInt(SiteClient.Sql("CALL RALRORA_DNNArticleCommentAdd(@p0, 'commenter', NOW(), @p1, @p1, 0, '127.0.0.1', 0, @p2, NULL, NULL)", articleId, text, userId))
    End Function

    ''' <summary>Gives a role (-1 all users) one of the module's MODULE_DNNArticle permissions; returns the grant's id.</summary>
    Public Function Grant(ByVal key As String, ByVal roleId As Integer) As Integer
        Dim permissionId As Integer = CInt(SiteClient.Sql("SELECT PermissionID FROM Permission WHERE PermissionCode = 'MODULE_DNNArticle' AND PermissionKey = @p0", key))
        Return CInt(SiteClient.Sql("INSERT INTO ModulePermission (ModuleID, PermissionKey, RoleID, PermissionID, AllowAccess, UserID) VALUES (@p0, @p1, @p2, @p3, 1, -1); SELECT LAST_INSERT_ID()", List(1), key, roleId, permissionId))
    End Function

    ''' <summary>Posts the page back as a script link does: an event target and its argument.</summary>
    Public Function PostBack(ByVal site As SiteClient, ByVal target As String, ByVal argument As String) As String
        Dim fields As Dictionary(Of String, String) = SiteClient.FormFields(site.Html)
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = argument
        Dim body As New StringBuilder()
        For Each f As KeyValuePair(Of String, String) In fields
            body.Append(If(body.Length = 0, "", "&")).Append(HttpUtility.UrlEncode(f.Key)).Append("="c).Append(HttpUtility.UrlEncode(f.Value))
        Next
        Dim action As String = HttpUtility.HtmlDecode(Regex.Match(site.Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return site.Post(If(action.StartsWith("/"), action, "/" & action), "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(body.ToString()))
    End Function

    ''' <summary>The postback target of the first script link whose id contains the text given, after a marker text.</summary>
    Public Function LinkTarget(ByVal html As String, ByVal idPart As String, Optional ByVal after As String = "") As String
        Dim start As Integer = If(after = "", 0, Math.Max(0, html.IndexOf(after)))
        Return HttpUtility.HtmlDecode(Regex.Match(html.Substring(start), "<a id=""[^""]*" & Regex.Escape(idPart) & "[^""]*""[^>]*href=""javascript:__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value)
    End Function

    ''' <summary>The __doPostBack argument of the script link whose text is given.</summary>
    Public Function LinkArgument(ByVal html As String, ByVal text As String) As String
        Return HttpUtility.HtmlDecode(Regex.Match(html, "__doPostBack\(&#39;[^&]*&#39;,&#39;([^&]*)&#39;\)""[^>]*>" & Regex.Escape(text) & "<").Groups(1).Value)
    End Function

    ''' <summary>The mail messages written to the site's pickup folder since a moment (headers and decoded body).</summary>
    Public Function MailSince(ByVal since As DateTime) As List(Of String)
        Dim result As New List(Of String)
        Dim dir As String = Path.Combine(SiteClient.SiteDir, "mail")
        If Directory.Exists(dir) Then
            For Each f As String In Directory.GetFiles(dir, "*.eml")
                If File.GetLastWriteTimeUtc(f) < since.AddSeconds(-1) Then Continue For
                Dim text As String = File.ReadAllText(f)
                Dim split As Integer = text.IndexOf(vbCrLf & vbCrLf)
                If split > 0 AndAlso text.Substring(0, split).Contains("Content-Transfer-Encoding: base64") Then
                    text = text.Substring(0, split) & vbCrLf & vbCrLf & Encoding.UTF8.GetString(Convert.FromBase64String(text.Substring(split + 4).Replace(vbCrLf, "")))
                End If
                result.Add(text)
            Next
        End If
        Return result
    End Function
End Module
