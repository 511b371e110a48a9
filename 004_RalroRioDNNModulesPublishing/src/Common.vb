Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users
Imports RalroRio.DNN.Modules.Publishing.DAL

''' <summary>
''' The publishing modules' shared values, enums and helpers: paths, setting keys and their
''' defaults, culture and dates, rights from the RoleIDsEditor/RoleIDsPublisher settings, article
''' links, the template list renderers and the XML and HTML helpers. A Module, so its members are
''' also reached unqualified.
''' </summary>
Public Module Common

#Region "Enums"
    Public Enum RelatedArticleTypes
        OneWay = 1
        BiWay = 2
        AdHoc = 3
    End Enum

    Public Enum RalroRioModuleTypes
        PublishArticleDetails
        PublishArticleList
        PublishSearch
        PublishVideoDetails
    End Enum

    ''' <summary>Each name is also the setting's name in the global settings table.</summary>
    Public Enum GlobalSettingsKeys
        ArticleThumbDefaultHeight
        ArticleThumbDefaultWidth
        BitlyAPIKey
        BitlyLogin
        BitlyURL
        CachingTime
        DefaultArticleDetailPage
        DefaultArticleListTemplate
        DefaultArticleThumbCrop
        DefaultArticleThumbResize
        DefaultAuthorPage
        DefaultCategoryPage
        DefaultContentTypePage
        DefaultFeaturedIcon
        DefaultFeaturedText
        DefaultGalleryDetailsPage
        DefaultIconCrop
        DefaultIconResize
        DefaultSearchResultsPage
        FacebookAccessToken
        FacebookAccountQuery_URL
        FacebookPOST_URL
        FacebookProfileName
        FacebookRequestTokenURL
        FacebookUserID
        IconDefaultHeight
        IconDefaultWidth
        MLDefaultLanguage
        NotFoundDisplayMessage
        RoleIDsEditor
        RoleIDsPublisher
        ShareThisButton
        ShareThisLink
        TwitterAccessToken
        TwitterAccessTokenSecret
        TwitterApplicationID
        TwitterApplicationSecret
        TwitterPostURL
        VideoPayerPageModuleID
        VideoPlayerPageID
    End Enum

    ''' <summary>The names go to the list procedures as their OrderBy value.</summary>
    Public Enum ListSettingsOrderBy
        AverageRating
        MostCommented
        MostEmailed
        MostRecommended
        MostViewed
        PublishDate
        Title
    End Enum

    ''' <summary>Category type 0 stands for every type.</summary>
    Public Enum CategoryTypes
        Keyword = 1
        Region = 2
    End Enum

    Public Enum AuthorshipType
        Author = 1
        Contributor = 2
    End Enum

    Public Enum TypeOfIssueList
        List
        Grid
    End Enum

    ''' <summary>The paging control under its Common name.</summary>
    Public Class PagingControl
        Inherits Global.RalroRio.DNN.Modules.Publishing.PagingControl
    End Class
#End Region

#Region "Values"
    Public Const PathToResources As String = "~/DesktopModules/RalroRioPublish/Resources/"
    Public Const PathToArticleList As String = "~/DesktopModules/RalroRioPublish/ArticleList/"
    Public Const PathToArticleDetail As String = "~/DesktopModules/RalroRioPublish/ArticleDetail/"

    Public Const ArticleDetailModuleName As String = "RalroRio_PublishDetails"
    Public Const GalleryDetailModuleName As String = "RalroRio_GalleryDetails"
    Public Const VideoDetailModuleName As String = "PF_Video"
    Public Const DashboardModuleName As String = "PF-NewsDashboard"

    Public Const TabToPutArticleDetailsOn As String = "Details Page"
    Public Const TabToPutGalleryDetailsOn As String = "Gallery Details Page"
    Public Const TabToPutVideoDetailsOn As String = "Video Player Page"

    ''' <summary>Assigning an article to a category also assigns it up the category tree.</summary>
    Public Const ArticleCategoryAssignTree As Boolean = True

    ''' <summary>Tens of minutes that settings and pages stay cached; 0 reads them afresh on each request.</summary>
    Public Const DefaultSettingCachingTime As Double = 0

    ''' <summary>Stands for the link of an article that is not saved yet, in a social post's text.</summary>
    Public Const SocialNetworkingNewArticleLinkToken As String = "[ArticleLink]"

    Public Const xmlRootTagName As String = "root"
    Public Const xmlRootOpeningTag As String = "<root>"
    Public Const xmlRootClosingTag As String = "</root>"

    ''' <summary>Facebook, Twitter and bit.ly are reached here: on this machine, the site's stand-in (web.config's SocialNetworkingUrl).</summary>
    Private ReadOnly SocialNetworkingUrl As String = System.Configuration.ConfigurationManager.AppSettings("SocialNetworkingUrl")

    ''' <summary>The value of each global setting that is not stored yet, by its key name.</summary>
    Public ReadOnly GlobalSettingsDefaultValues As New Dictionary(Of String, String) From {
        {"ArticleThumbDefaultHeight", "100"}, {"ArticleThumbDefaultWidth", "100"},
        {"BitlyAPIKey", ""}, {"BitlyLogin", ""}, {"BitlyURL", SocialNetworkingUrl & "bitly.ashx?login={0}&apiKey={1}&longUrl={2}&format=xml"},
        {"CachingTime", "0"},
        {"DefaultArticleDetailPage", ""}, {"DefaultArticleListTemplate", "List.ascx"},
        {"DefaultArticleThumbCrop", "False"}, {"DefaultArticleThumbResize", "False"},
        {"DefaultAuthorPage", ""}, {"DefaultCategoryPage", ""}, {"DefaultContentTypePage", ""},
        {"DefaultFeaturedIcon", ""}, {"DefaultFeaturedText", "Featured"},
        {"DefaultGalleryDetailsPage", ""}, {"DefaultIconCrop", "False"}, {"DefaultIconResize", "False"},
        {"DefaultSearchResultsPage", ""},
        {"FacebookAccessToken", ""}, {"FacebookAccountQuery_URL", SocialNetworkingUrl & "facebook.ashx?accounts=me&access_token={access_token}"},
        {"FacebookPOST_URL", SocialNetworkingUrl & "facebook.ashx?id={user_id}&access_token={access_token}"},
        {"FacebookProfileName", ""}, {"FacebookRequestTokenURL", SocialNetworkingUrl & "facebook.ashx?dialog=oauth&client_id={client_id}&redirect_uri={redirect_url}&scope=publish_stream,manage_pages,offline_access"},
        {"FacebookUserID", ""}, {"IconDefaultHeight", "25"}, {"IconDefaultWidth", "25"},
        {"MLDefaultLanguage", ""}, {"NotFoundDisplayMessage", "True"},
        {"RoleIDsEditor", "Administrators"}, {"RoleIDsPublisher", "Administrators"},
        {"ShareThisButton", ""}, {"ShareThisLink", ""},
        {"TwitterAccessToken", ""}, {"TwitterAccessTokenSecret", ""}, {"TwitterApplicationID", ""}, {"TwitterApplicationSecret", ""},
        {"TwitterPostURL", SocialNetworkingUrl & "twitter.ashx"},
        {"VideoPayerPageModuleID", ""}, {"VideoPlayerPageID", ""}}
#End Region

#Region "Culture and dates"
    Public Function GetCurrentCulture() As String
        Return System.Threading.Thread.CurrentThread.CurrentCulture.Name
    End Function

    Public Function GetCurrentPortalID() As Integer
        Return PortalController.GetCurrentPortalSettings().PortalId
    End Function

    ''' <summary>The host's version (major, minor, build) from its portal settings; x is left as it is.</summary>
    Public Sub GetDNNVersion(ByRef major As Integer, ByRef minor As Integer, ByRef build As Integer, ByRef x As Integer)
        Dim parts() As String = PortalController.GetCurrentPortalSettings().Version.Split("."c)
        Integer.TryParse(parts(0), major)
        If parts.Length > 1 Then Integer.TryParse(parts(1), minor)
        If parts.Length > 2 Then Integer.TryParse(parts(2), build)
    End Sub

    Public Function GetMinSqlDateTime() As DateTime
        Return New DateTime(1753, 1, 1)
    End Function

    Public Function GetMaxSqlDateTime() As DateTime
        Return New DateTime(9999, 12, 31)
    End Function

    Private Function RequestCulture(ByVal request As System.Web.HttpRequest) As CultureInfo
        Return CultureInfo.CurrentCulture
    End Function

    ''' <summary>A date in the current culture: the short date (with the time when withTime), or the given format.</summary>
    Public Function GetLocalizedStringFromDate(ByVal value As DateTime, ByVal withTime As Boolean, ByVal request As System.Web.HttpRequest, Optional ByVal format As String = "") As String
        If format <> "" Then Return value.ToString(format, RequestCulture(request))
        Return value.ToString(If(withTime, "g", "d"), RequestCulture(request))
    End Function

    Public Function GetLocalizedTimeStringFromDate(ByVal value As DateTime, ByVal request As System.Web.HttpRequest) As String
        Return value.ToString("t", RequestCulture(request))
    End Function

    Public Function GetDateFromLocalizedString(ByVal value As String, ByVal request As System.Web.HttpRequest) As DateTime
        Return DateTime.Parse(value, RequestCulture(request))
    End Function

    ''' <summary>The portal's languages, comma separated; isMultiLocale tells whether there is more than one.</summary>
    Public Function GetAllLocalesString(ByVal ps As PortalSettings, ByRef isMultiLocale As Boolean) As String
        Dim locales() As String = DotNetNuke.Services.Localization.Localization.EnabledLocales
        isMultiLocale = locales.Length > 1
        Return String.Join(",", locales)
    End Function

    ''' <summary>Minutes that article lists stay cached (the CachingTime setting); 0 or less turns caching off.</summary>
    Public Function GetSystemCachingTime(ByVal portalId As Integer) As Double
        Dim value As Double = 0
        Double.TryParse((New ControllerGlobalSettings).GetGlobalSettingLogical(portalId, GlobalSettingsKeys.CachingTime), NumberStyles.Float, CultureInfo.InvariantCulture, value)
        Return value
    End Function
#End Region

#Region "Settings and pages"
    ''' <summary>Writes the default settings of a new module of the given type.</summary>
    Public Sub GetDefaultModuleSettings(ByVal settings As Hashtable, ByVal moduleId As Integer, ByVal portalId As Integer, ByVal tabId As Integer, ByVal moduleType As RalroRioModuleTypes)
        settings.Clear()
        Select Case moduleType
            Case RalroRioModuleTypes.PublishArticleList
                settings("ListTemplate") = "List.ascx"
                settings("ListContent") = "Articles"
                settings("OrderBy") = ListSettingsOrderBy.PublishDate.ToString
                settings("OrderDirection") = "DESC"
                settings("ArticlesPerPage") = "3"
                settings("EnablePaging") = "True"
                settings("TotalArticlesToList") = "-1"
                settings("UseFilters") = "True"
                settings("EnableReadFullArticleLink") = "True"
                settings("ReadFullArticleText") = "Read more"
            Case RalroRioModuleTypes.PublishArticleDetails, RalroRioModuleTypes.PublishVideoDetails
                settings("ListTemplate") = "Article.ascx"
            Case RalroRioModuleTypes.PublishSearch
                settings("SearchTracking") = "True"
                settings("SearchResultsTuningSearchSubtitle") = "True"
                settings("SearchResultsTuningSearchDescription") = "True"
                settings("SearchResultsTuningSearchDetail") = "False"
        End Select
        If moduleId > 0 Then
            Dim mc As New DotNetNuke.Entities.Modules.ModuleController
            For Each key As String In settings.Keys
                mc.UpdateModuleSetting(moduleId, key, CStr(settings(key)))
            Next
        End If
    End Sub

    ''' <summary>The ID of the portal's page of that name, or -1.</summary>
    Public Function IsTabInSystem(ByVal tabName As String, ByVal portalId As Integer) As Integer
        Dim tab As DotNetNuke.Entities.Tabs.TabInfo = (New DotNetNuke.Entities.Tabs.TabController).GetTabByName(tabName, portalId)
        Return If(tab Is Nothing, -1, tab.TabID)
    End Function

    ''' <summary>Whether a module of the named desktop module stands on the page (not deleted unless notDeletedOnly is False).</summary>
    Public Function IsDesktopModuleOnTab(ByVal moduleName As String, ByVal tabId As Integer, ByVal notDeletedOnly As Boolean, ByVal portalId As Integer, ByVal paneName As String) As Boolean
        For Each m As DotNetNuke.Entities.Modules.ModuleInfo In (New DotNetNuke.Entities.Modules.ModuleController).GetTabModules(tabId).Values
            If m.ModuleName = moduleName AndAlso (Not notDeletedOnly OrElse Not m.IsDeleted) AndAlso (paneName = "" OrElse m.PaneName = paneName) Then Return True
        Next
        Return False
    End Function
#End Region

#Region "Rights"
    Private Function IsInRoleSetting(ByVal user As UserInfo, ByVal portalId As Integer, ByVal key As GlobalSettingsKeys) As Boolean
        If user Is Nothing OrElse user.UserID < 0 Then Return False
        For Each role As String In (New ControllerGlobalSettings).GetGlobalSettingLogical(portalId, key).Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            If user.IsInRole(role.Trim()) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Hosts, and users in a role named by the RoleIDsEditor or RoleIDsPublisher setting, edit articles.</summary>
    Public Function UserCanEditArticle(ByVal user As UserInfo, ByVal portalId As Integer) As Boolean
        If user Is Nothing Then Return False
        Return UserIsHost(user) OrElse IsInRoleSetting(user, portalId, GlobalSettingsKeys.RoleIDsEditor) OrElse IsInRoleSetting(user, portalId, GlobalSettingsKeys.RoleIDsPublisher)
    End Function

    Public Function UserCanEditArticle(ByVal userId As Integer, ByVal portalId As Integer) As Boolean
        Return UserCanEditArticle(UserController.GetUser(portalId, userId, False), portalId)
    End Function

    ''' <summary>An article limited to roles is seen by its editors and by users in one of its roles.</summary>
    Public Function UserCanViewArticle(ByVal user As UserInfo, ByVal portalId As Integer, ByVal articleId As Integer) As Boolean
        If UserCanEditArticle(user, portalId) Then Return True
        If user Is Nothing Then Return False
        For Each role As InfoArticleRoles In (New ControllerArticleRoles).GetAllRolesForArticle(articleId)
            If user.IsInRole(role.RoleName) Then Return True
        Next
        Return False
    End Function

    Public Function UserIsHost(ByVal user As UserInfo) As Boolean
        Return user IsNot Nothing AndAlso user.IsSuperUser
    End Function
#End Region

#Region "Links"
    ''' <summary>
    ''' The address of an article and the target to open it in: universal module items with a video
    ''' player page open there, others on the detail page (the given one, the article's own, the global
    ''' default, else the current page).
    ''' </summary>
    Public Sub getArticleLink(ByRef target As String, ByRef url As String, ByVal article As InfoArticle, ByVal user As UserInfo, ByVal ps As PortalSettings, ByVal detailTabId As Integer,
                              Optional ByVal additionalQueryString As String = "", Optional ByVal universalModuleId As Integer = -1, Optional ByVal galleryModuleId As Integer = -1,
                              Optional ByVal videoTabId As Integer = -1, Optional ByVal videoModuleId As Integer = -1, Optional ByVal currentTabId As Integer = -1)
        target = "_self"
        If universalModuleId > 0 AndAlso article.RalroRioModuleID = universalModuleId AndAlso videoTabId > 0 Then
            url = DotNetNuke.Common.Globals.NavigateURL(videoTabId, "", "lvid=" & article.ArticleID, "mvid=" & videoModuleId)
            Return
        End If
        Dim tabId As Integer = detailTabId
        If tabId <= 0 Then tabId = article.DetailTabID
        If tabId <= 0 Then Integer.TryParse((New ControllerGlobalSettings).GetGlobalSettingLogical(ps.PortalId, GlobalSettingsKeys.DefaultArticleDetailPage), tabId)
        If tabId <= 0 Then tabId = If(currentTabId > 0, currentTabId, ps.ActiveTab.TabID)
        url = (New CommonFriendlyUrls).GetFriendlyUrlTitle(article, tabId, ps.PortalId, additionalQueryString)
    End Sub

    Public Function HostFriendlyURLSetting() As Boolean
        Return CStr(DotNetNuke.Common.Globals.HostSettings("UseFriendlyUrls")) = "Y"
    End Function

    ''' <summary>A title as an address slug: lower case letters and digits joined by dashes.</summary>
    Public Function CreateFriendlySlug(ByVal text As String) As String
        Return Regex.Replace(If(text, "").ToLowerInvariant(), "[^a-z0-9]+", "-").Trim("-"c)
    End Function

    Public Function ResolveUrl(ByVal url As String) As String
        Return DotNetNuke.Common.Globals.ResolveUrl(url)
    End Function
#End Region

#Region "Template lists"
    Private Function Field(ByVal item As Object, ByVal name As String) As String
        Return System.Web.HttpUtility.HtmlEncode(CStr(item.GetType().GetProperty(name).GetValue(item, Nothing)))
    End Function

    Private Function Link(ByVal url As String, ByVal text As String) As String
        Return "<a href=""" & System.Web.HttpUtility.HtmlAttributeEncode(url) & """>" & text & "</a>"
    End Function

    Private Function Join(ByVal items As List(Of String)) As String
        Return String.Join(", ", items.ToArray())
    End Function

    ''' <summary>The related articles: their field as links to their detail page, or as text.</summary>
    Public Function GetTemplateArticleList(ByVal articles As List(Of InfoArticle), ByVal fieldName As String, ByVal asLinks As Boolean, ByVal user As UserInfo, ByVal ps As PortalSettings, ByVal detailTabId As Integer) As String
        Dim items As New List(Of String)
        For Each a As InfoArticle In articles
            Dim target As String = "", url As String = ""
            If asLinks Then getArticleLink(target, url, a, user, ps, detailTabId)
            items.Add(If(asLinks, Link(url, Field(a, fieldName)), Field(a, fieldName)))
        Next
        Return Join(items)
    End Function

    ''' <summary>The authors: their field as links to their author page (pfauthid), or as text.</summary>
    Public Function GetTemplateAuthorList(ByVal authors As List(Of InfoArticleAuthor), ByVal fieldName As String, ByVal portalId As Integer, ByVal tabId As Integer, Optional ByVal asLinks As Boolean = True) As String
        Dim items As New List(Of String)
        For Each a As InfoArticleAuthor In authors
            items.Add(If(asLinks, Link((New CommonFriendlyUrls).GetFriendlyUrlTitle(a, tabId, portalId), Field(a, fieldName)), Field(a, fieldName)))
        Next
        Return Join(items)
    End Function

    ''' <summary>The article's categories of one type: their field as links (pfcatid), or as text.</summary>
    Public Function GetTemplateCategoryList(ByVal categories As List(Of InfoArticleCategory), ByVal categoryType As CategoryTypes, ByVal fieldName As String, ByVal textOnly As Boolean, ByVal portalId As Integer, ByVal tabId As Integer) As String
        Dim items As New List(Of String)
        For Each c As InfoArticleCategory In categories
            If c.CategoryType <> categoryType Then Continue For
            items.Add(If(textOnly, Field(c, fieldName), Link((New CommonFriendlyUrls).GetFriendlyUrlTitle(c, tabId, portalId), Field(c, fieldName))))
        Next
        Return Join(items)
    End Function

    Public Function GetTemplateRegionList(ByVal categories As List(Of InfoArticleCategory), ByVal categoryType As CategoryTypes, ByVal fieldName As String, ByVal textOnly As Boolean, ByVal portalId As Integer, ByVal tabId As Integer) As String
        Return GetTemplateCategoryList(categories, categoryType, fieldName, textOnly, portalId, tabId)
    End Function

    ''' <summary>The link of a content type's page (pfcontenttypeid).</summary>
    Public Function GetTemplateContentTypeLink(ByVal contentType As InfoContentType, ByVal portalId As Integer, ByVal tabId As Integer) As String
        Return (New CommonFriendlyUrls).GetFriendlyUrlTitle(contentType, tabId, portalId)
    End Function

    ''' <summary>The article's issues: their field as text, or as links to the issue (IssueID).</summary>
    Public Function GetTemplateIssuesList(ByVal issues As List(Of InfoArticleIssue), ByVal fieldName As String, ByVal asLinks As Boolean) As String
        Dim items As New List(Of String)
        For Each i As InfoArticleIssue In issues
            items.Add(If(asLinks, Link(DotNetNuke.Common.Globals.NavigateURL(PortalController.GetCurrentPortalSettings().ActiveTab.TabID, "", "IssueID=" & i.IssueID), Field(i, fieldName)), Field(i, fieldName)))
        Next
        Return Join(items)
    End Function

    ''' <summary>The article's tags: their field as links (pftagid) to the tag page (the current page when -1), or as text.</summary>
    Public Function GetTemplateTagsList(ByVal tags As List(Of InfoArticleTag), ByVal fieldName As String, ByVal asLinks As Boolean, ByVal tabId As Integer, ByVal withCount As Boolean) As String
        Dim items As New List(Of String)
        If tabId <= 0 Then tabId = PortalController.GetCurrentPortalSettings().ActiveTab.TabID
        For Each t As InfoArticleTag In tags
            items.Add(If(asLinks, Link(DotNetNuke.Common.Globals.NavigateURL(tabId, "", "pftagid=" & t.TagID), Field(t, fieldName)), Field(t, fieldName)))
        Next
        Return Join(items)
    End Function
#End Region

#Region "XML and HTML"
    Private Function Attribute(ByVal node As XmlNode, ByVal name As String) As String
        If node Is Nothing OrElse node.Attributes Is Nothing OrElse node.Attributes(name) Is Nothing Then Return Nothing
        Return node.Attributes(name).Value
    End Function

    Public Function GetXMLAttributeSafeString(ByVal node As XmlNode, ByVal name As String) As String
        Return If(Attribute(node, name), "")
    End Function

    Public Function GetXMLAttributeSafeInteger(ByVal node As XmlNode, ByVal name As String) As Integer
        Dim value As Integer = -1
        Integer.TryParse(Attribute(node, name), value)
        Return value
    End Function

    Public Function GetXMLAttributeSafeBoolean(ByVal node As XmlNode, ByVal name As String) As Boolean
        Dim value As String = Attribute(node, name)
        Return value IsNot Nothing AndAlso (value = "1" OrElse value.Equals("true", StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetXMLAttributeSafeDateTime(ByVal node As XmlNode, ByVal name As String) As DateTime
        Dim value As DateTime = DateTime.MinValue
        DateTime.TryParse(Attribute(node, name), CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        Return value
    End Function

    Public Function GetXMLAttributeSafeDecimal(ByVal node As XmlNode, ByVal name As String) As Decimal
        Dim value As Decimal = 0
        Decimal.TryParse(Attribute(node, name), NumberStyles.Number, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>The HTML a control renders.</summary>
    Public Function RenderControl(ByVal control As System.Web.UI.Control) As String
        Dim sw As New StringWriter()
        control.RenderControl(New System.Web.UI.HtmlTextWriter(sw))
        Return sw.ToString()
    End Function

    Public Function StripHtmlTags(ByVal html As String) As String
        Return Regex.Replace(If(html, ""), "<[^>]*>", "")
    End Function

    Public Sub RecordException(ByVal ex As Exception)
        DotNetNuke.Services.Exceptions.Exceptions.LogException(ex)
    End Sub

    ''' <summary>Links the paging theme's style sheet (Resources/paging/&lt;theme&gt;.css) into the page.</summary>
    Public Sub RegisterPagingTheme(ByVal page As System.Web.UI.Page, ByVal theme As String)
        If String.IsNullOrEmpty(theme) OrElse page Is Nothing OrElse page.Header Is Nothing Then Return
        Dim css As New System.Web.UI.HtmlControls.HtmlLink()
        css.Href = page.ResolveUrl(PathToResources & "paging/" & theme & ".css")
        css.Attributes("rel") = "stylesheet"
        css.Attributes("type") = "text/css"
        page.Header.Controls.Add(css)
    End Sub
#End Region

End Module
