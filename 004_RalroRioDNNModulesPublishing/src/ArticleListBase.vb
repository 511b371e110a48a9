Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Data
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Framework
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.UI.WebControls

Imports RalroRio.DNN.Modules.Publishing.DAL
Imports RalroRio.DNN.Modules.Publishing.BLL
Imports RalroRio.DNN.Modules.Publishing.Base
Imports RalroRio.DNN.Modules.Publishing.Caching

Imports System
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Web
Imports System.Web.Mail
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Renders article lists, a single article, categories or issues through repeaters a derived
''' control declares, on top of the settings and loaders inherited from ArticleLoader. Page_Init
''' reads settings and configures paging, Page_Load binds the first repeater present, a paging event
''' rebinds, and PreRender puts in a not-found message when no articles loaded. The article binds
''' bulk-load tags, categories, issues, related articles, authors, contributors and event locations
''' into dictionaries keyed by article ID, but only for the kinds the TemplateHas flags request. The
''' ItemDataBound handlers then fill named placeholders per item from the article and those
''' dictionaries, after resolving each item's detail page and template.
''' </summary>
Public MustInherit Class ArticleListBase
    Inherits ArticleLoader
#Region "Controls"

    ''' <summary>
    ''' These WithEvents fields are meant to be matched by ID to controls in the derived control's
    ''' markup. Page_Load chooses a binding path by which of the four repeaters is present. The link
    ''' and paging controls are checked for Nothing before each use, so a template may leave any of
    ''' them out.
    ''' </summary>
    Protected WithEvents lblMessage As Label
    ''' <summary>
    ''' When both paging controls exist, this one receives the page size, current page and total,
    ''' because the bind methods test it first in an If/ElseIf. The query string parameters are
    ''' still copied to both.
    ''' </summary>
    Public WithEvents ctlPagingControl As DOTNETNUKE.UI.WebControls.PagingControl 'changed to PUBLIC on 3.22.12
    Protected WithEvents rptrArticles As Repeater
    Protected WithEvents rptrArticle As Repeater
    Protected WithEvents rptrCategories As Repeater
    Protected WithEvents rptrIssues As Repeater
    Protected WithEvents linkAdditionalUrl As HyperLink
    Protected WithEvents linkRSS As HyperLink
    Protected WithEvents linkReadFullArticleLink As HyperLink
    ''' <summary>
    ''' Page_Init chooses its Mode from the paging setting and attaches pfPagingControl_PagingEvent,
    ''' which rebinds the list for the page the visitor picked.
    ''' </summary>
    Protected WithEvents pfPagingControl As PagingControl
    Protected WithEvents pnlUpdate As System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Filled only for items that show an edit icon. Because it is a field and not a local, the
    ''' value from the previous item stays until the next edit-capable item overwrites it.
    ''' </summary>
    Private EditArticleLink As String = ""
    ''' <summary>
    ''' Backing store for SearchParams. BindArticles reads it and extends it before passing it to
    ''' the paging controls as their query string.
    ''' </summary>
    Private _SearchParams As String = ""
#End Region

#Region " Public Variables"

    ''' <summary>
    ''' Row-break counters for two- and three-column table templates. rptrArticles_ItemDataBound
    ''' advances them once per rendered item, so their values carry over from item to item within
    ''' one bind.
    ''' </summary>
    Public TwoColBaseSeperator As Integer = 0
    Public ThreeColBaseSeperator As Integer = 0
    ''' <summary>
    ''' Fallback detail page and template for article links, used only when neither the list module
    ''' nor the article's content type supplies one (see getDetailTemplate and
    ''' getDetailLocationWithContentTypeID).
    ''' </summary>
    Public AuthCatDetailLocation As Integer = 0
    Public AuthCatDetailTemplate As String = ""

    ''' <summary>
    ''' Results of detail resolution for the item currently being rendered.
    ''' rptrArticles_ItemDataBound resets both before each article, and every link built for that
    ''' item reads them.
    ''' </summary>
    Private ArticleDetailsLocation As Integer = 0
    Private ArticleDetailsTemplate As String = ""

    ''' <summary>
    ''' Passed to Common.getArticleLink for every article, so whatever is set here is used when each
    ''' article URL is built.
    ''' </summary>
    Public additionalQueryString As String = ""
    ''' <summary>
    ''' When set, the read-full-article link keeps only its URL. No text, target or template cookie
    ''' is added, and the link is never hidden.
    ''' </summary>
    Public IsSlideShowTemplate As Boolean

    ''' <summary>
    ''' The article that BindArticle loads and that PredicateArticle compares against.
    ''' </summary>
    Private _ArticleID As Integer
    ''' <summary>
    ''' User whose rights decide edit icons and role-restricted articles. The constructor sets it
    ''' only for signed-in users, so for anonymous visitors it stays Nothing unless a caller assigns
    ''' it.
    ''' </summary>
    Private _ExternalUserInfo As UserInfo
    ''' <summary>
    ''' Nullable so the constructor can tell whether a portal was already chosen. Every controller
    ''' and settings call in this class uses this value rather than PortalId, so assigning it points
    ''' the whole list at that portal.
    ''' </summary>
    Private _ExternalPortalID As Integer? = Nothing
  
    ''' <summary>
    ''' Template flags that say which related data the template displays. Each False flag skips one
    ''' bulk query in BindArticles and BindArticle, and the matching placeholders then stay empty
    ''' because their dictionary has no entries.
    ''' </summary>
    Private _TemplateHasTags As Boolean
    Private _TemplateHasCategories As Boolean
    Private _TemplateHasContentTypes As Boolean
    Private _TemplateHasIssues As Boolean
    Private _TemplateHasRelatedArticles As Boolean
    Private _TemplateHasAuthors As Boolean
    Private _TemplateHasContributors As Boolean
    Private _TemplateHasLocations As Boolean

    ''' <summary>
    ''' Lookups from article ID to that article's related records, filled by the bind methods and
    ''' read by rptrArticles_ItemDataBound. A missing key means the article has none, or that the
    ''' matching TemplateHas flag was off.
    ''' </summary>
    Private oArticleTags As New Dictionary(Of Integer, List(Of InfoArticleTag))
    Private oArticleCategories As New Dictionary(Of Integer, List(Of InfoArticleCategory))
    Private oArticleIssues As New Dictionary(Of Integer, List(Of InfoArticleIssue))
    Private oRelatedArticles As New Dictionary(Of Integer, List(Of InfoArticle))
    Private oArticleAuthors As New Dictionary(Of Integer, List(Of InfoArticleAuthor))
    Private oArticleContributors As New Dictionary(Of Integer, List(Of InfoArticleAuthor))
    ''' <summary>
    ''' Maps an event article's ID to the location articles linked to it. It is filled only when the
    ''' template uses locations and both the event and location modules exist in the portal.
    ''' </summary>
    Private oEventLocations As New Dictionary(Of Integer, List(Of InfoArticle))
    ''' <summary>
    ''' All module records for the portal, reloaded on each bind. They are also handed to
    ''' GetDashboardNameForArticle when the edit link is built.
    ''' </summary>
    Private RalroRioModules As List(Of InfoRalroRioModule) = Nothing

    ''' <summary>
    ''' Records picked out of RalroRioModules by name. Item rendering compares each article's
    ''' RalroRioModuleID with these to choose gallery, video, event or contact handling. A module
    ''' that is not found leaves its field as it was before.
    ''' </summary>
    Private PublishModule As InfoRalroRioModule = Nothing
    Private EventModule As InfoRalroRioModule = Nothing
    Private ContactModule As InfoRalroRioModule = Nothing
    Private UniversalModule As InfoRalroRioModule = Nothing
    Private GalleryModule As InfoRalroRioModule = Nothing

    Private VideoContentType As InfoContentType = Nothing
#End Region

#Region "Public Properties"

    Property ArticleID() As Integer
        Get
            Return _ArticleID
        End Get
        Set(ByVal Value As Integer)
            _ArticleID = Value
        End Set
    End Property

    Property ExternalUserInfo() As UserInfo
        Get
            Return _ExternalUserInfo
        End Get
        Set(ByVal Value As UserInfo)
            _ExternalUserInfo = Value
        End Set
    End Property

    Property ExternalPortalID() As Integer?
        Get
            Return _ExternalPortalID
        End Get
        Set(value As Integer?)
            _ExternalPortalID = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inherited intMonthFilter so a hosting control can set a month filter before
    ''' Page_Load calls BindArticles, which in turn calls LoadArticles.
    ''' </summary>
    Property ExternalMonthFilter() As Integer?
        Get
            Return intMonthFilter
        End Get
        Set(ByVal Value As Integer?)
            intMonthFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inherited intYearFilter in the same way as ExternalMonthFilter.
    ''' </summary>
    Property ExternalYearFilter() As Integer?
        Get
            Return intYearFilter
        End Get
        Set(ByVal Value As Integer?)
            intYearFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so it is Object. It passes straight through to the inherited
    ''' strContentTypeIDs used when articles are loaded.
    ''' </summary>
    Property ExternalstrContentTypeIDs
        Get
            Return strContentTypeIDs
        End Get
        Set(ByVal Value)
            strContentTypeIDs = Value
        End Set
    End Property

    ''' <summary>
    ''' Untyped pass-through to the inherited strCategoryIDs, in the same way as
    ''' ExternalstrContentTypeIDs.
    ''' </summary>
    Property ExternalstrCategoryIDs
        Get
            Return strCategoryIDs
        End Get
        Set(ByVal Value)
            strCategoryIDs = Value
        End Set
    End Property

    Public Sub New()
        ' DotNetNuke uses -1 as the UserID of an anonymous visitor, so for such visitors
        ' ExternalUserInfo is left Nothing and the permission helpers receive Nothing.
        If UserInfo.UserID <> -1 Then
            ExternalUserInfo = UserInfo
        End If
        ' The backing field starts as Nothing, so at construction this always copies the module's
        ' PortalId. Setting ExternalPortalID later is how a caller chooses another portal.
        If Not ExternalPortalID.HasValue Then
            ExternalPortalID = PortalId
        End If
    End Sub

    ''' <summary>
    ''' Extra query string segments for paging links. When paging is used, BindArticles appends a
    ''' "/" and the article filter message to it.
    ''' </summary>
    Property SearchParams() As String
        Get
            Return _SearchParams
        End Get
        Set(ByVal Value As String)
            _SearchParams = Value
        End Set
    End Property

#End Region

#Region "Public Shared Properties"

    ''' <summary>
    ''' Kept in ViewState under a key that includes ModuleId, so two instances of the module on one
    ''' page do not share the flag and it survives postbacks. It reads False until a bind has run.
    ''' </summary>
    Private Property UserCanEdit() As Boolean
        Get
            If ViewState("UserCanEdit" & ModuleId) IsNot Nothing Then
                Return CBool(ViewState("UserCanEdit" & ModuleId))
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("UserCanEdit" & ModuleId) = Value
        End Set
    End Property

    Public Property TemplateHasTags As Boolean
        Get
            Return _TemplateHasTags
        End Get
        Set(value As Boolean)
            _TemplateHasTags = value
        End Set
    End Property

    Public Property TemplateHasCategories As Boolean
        Get
            Return _TemplateHasCategories
        End Get
        Set(value As Boolean)
            _TemplateHasCategories = value
        End Set
    End Property

    Public Property TemplateHasContentTypes As Boolean
        Get
            Return _TemplateHasContentTypes
        End Get
        Set(value As Boolean)
            _TemplateHasContentTypes = value
        End Set
    End Property

    Public Property TemplateHasIssues As Boolean
        Get
            Return _TemplateHasIssues
        End Get
        Set(value As Boolean)
            _TemplateHasIssues = value
        End Set
    End Property

    Public Property TemplateHasRelatedArticles As Boolean
        Get
            Return _TemplateHasRelatedArticles
        End Get
        Set(value As Boolean)
            _TemplateHasRelatedArticles = value
        End Set
    End Property

    Public Property TemplateHasAuthors As Boolean
        Get
            Return _TemplateHasAuthors
        End Get
        Set(value As Boolean)
            _TemplateHasAuthors = value
        End Set
    End Property

    Public Property TemplateHasContributors As Boolean
        Get
            Return _TemplateHasContributors
        End Get
        Set(value As Boolean)
            _TemplateHasContributors = value
        End Set
    End Property

    Public Property TemplateHasLocations As Boolean
        Get
            Return _TemplateHasLocations
        End Get
        Set(value As Boolean)
            _TemplateHasLocations = value
        End Set
    End Property

#End Region

#Region "Base Page Methods"

    ''' <summary>
    ''' Runs after Page_Load and any paging event, so it sees the final oArticles and can swap the
    ''' list for a message when nothing was loaded.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Starts as True, so a module setting other than blank, "Inherit", "Show" or "DontShow"
        ' leaves the message shown.
        Dim ShowDefaultMessage As Boolean = True
        Dim objGlobalSettings As New ControllerGlobalSettings

        If Settings.Item(GetSettingKey("NotFoundMessage")) IsNot Nothing Then
            Dim NotFoundMessageOverRide As String = Settings.Item(GetSettingKey("NotFoundMessage")).ToString.Trim
            ' Blank and "Inherit" both defer to the portal-wide setting, the same as when the
            ' module has no setting at all. Boolean.TryParse writes False when the stored text is
            ' not a boolean, so an unparseable global value hides the message.
            If NotFoundMessageOverRide = "" Then
                Boolean.TryParse(objGlobalSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.NotFoundDisplayMessage), ShowDefaultMessage)
            ElseIf NotFoundMessageOverRide = "Inherit" Then
                Boolean.TryParse(objGlobalSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.NotFoundDisplayMessage), ShowDefaultMessage)
            ElseIf NotFoundMessageOverRide = "Show" Then
                ShowDefaultMessage = True
            ElseIf NotFoundMessageOverRide = "DontShow" Then
                ShowDefaultMessage = False
            End If
        Else
            Boolean.TryParse(objGlobalSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.NotFoundDisplayMessage), ShowDefaultMessage)
        End If

        ' Looks up the not-found text for the current culture, with the portal's default language
        ' passed as well. The hard-coded English text stays in place only when no record comes
        ' back.
        Dim objController As New ControllerNotFoundMessage
        Dim objNotFound As New InfoNotFoundMessage
        objNotFound = objController.GetNotFoundMessage(ExternalPortalID, Common.GetCurrentCulture, PortalSettings.DefaultLanguage)
        Dim Title As String = "Information Requested is Not Found"
        Dim Message As String = "Information Requested is Not Found"

        If objNotFound IsNot Nothing Then
            Title = objNotFound.Title
            Message = objNotFound.Description
        End If

        If ShowDefaultMessage Then
            Dim HasArticles As Boolean = True
            ' oArticles is inherited from ArticleLoader. A list that was never loaded and an empty
            ' list both count as having no articles.
            If oArticles Is Nothing Then
                HasArticles = False
            ElseIf oArticles.Count <= 0 Then
                HasArticles = False
            End If

            If Not HasArticles Then
                Dim Messageltr As New Literal
                Messageltr.Text = Message
                ' The literal replaces every child control of the article list repeater. Only
                ' rptrArticles gets the message, so single-article, category and issue templates
                ' show nothing extra.
                If rptrArticles IsNot Nothing Then
                    rptrArticles.Controls.Clear()
                    rptrArticles.Controls.Add(Messageltr)
                    rptrArticles.Visible = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' ReadSettings must run first, because settingPagingType and every other setting used below
    ''' come from it.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Copy settings to Vars
        ReadSettings()

        'Check to see if paging control is declared
        If pfPagingControl IsNot Nothing Then

            'Check to see what should be rendered
            If settingPagingType = PagingControl.PagingType.Ajax.ToString And DotNetNuke.Framework.AJAX.IsInstalled Then
                ' Ajax mode needs both the setting and an installed ASP.NET AJAX. If Ajax is
                ' chosen but not installed, the value matches neither test and the control gets
                ' Other, not Postback.
                pfPagingControl.Mode = PagingControl.PagingType.Ajax
            ElseIf settingPagingType = PagingControl.PagingType.Postback.ToString Then
                pfPagingControl.Mode = PagingControl.PagingType.Postback
            Else
                pfPagingControl.Mode = PagingControl.PagingType.Other
            End If

            'Assign the module configuration
            pfPagingControl.ModuleConfiguration = Me.ModuleConfiguration

            'Wire up the event handler to the paging event
            AddHandler pfPagingControl.PagingEvent, AddressOf pfPagingControl_PagingEvent

        End If

    End Sub

    ''' <summary>
    ''' The repeaters are tested in a fixed order: article list, single article, categories, issues.
    ''' Only the first one present is bound. Any exception is passed to ProcessModuleLoadException,
    ''' which shows the module error instead of failing the whole page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            If rptrArticles IsNot Nothing Then
                Me.BindArticles(False)
            ElseIf rptrArticle IsNot Nothing Then
                Me.BindArticle(False)
            ElseIf rptrCategories IsNot Nothing Then
                Me.BindCategories()
            ElseIf rptrIssues IsNot Nothing Then
                Me.BindIssues()
            End If

        Catch exc As Exception    'Module failed to load
            ProcessModuleLoadException("Error Loading the Article List:", Me, exc, True)
        End Try

    End Sub

#End Region

#Region "Interface Methods"

    ''' <summary>
    ''' LoadCategories fills the inherited oCategories. Paging and RSS are hidden because a category
    ''' list is shown whole. Page_Load calls this only when rptrCategories exists, which the
    ''' unguarded repeater calls below rely on.
    ''' </summary>
    Public Function BindCategories() As Boolean
        Dim ErrMsg As String = ""
        Dim result As Boolean = False
        LoadCategories()

        'Setting the paging control for Categories does not make sense
        If ctlPagingControl IsNot Nothing Then
            ctlPagingControl.Visible = False
        End If
        If linkRSS IsNot Nothing Then
            linkRSS.Visible = False
        End If

        If oCategories IsNot Nothing Then
            If oCategories.Count > 0 Then
                rptrCategories.DataSource = oCategories
                rptrCategories.DataBind()
            Else
                rptrCategories.Visible = False
            End If
        Else
            rptrCategories.Visible = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same pattern as BindCategories, using LoadIssues and the inherited oIssues. The paging
    ''' control and RSS link are hidden, and the repeater is hidden when there are no issues.
    ''' </summary>
    Public Function BindIssues() As Boolean
        Dim result As Boolean = False
        LoadIssues()


        'Setting the paging control for Issues does not make sense
        If ctlPagingControl IsNot Nothing Then
            ctlPagingControl.Visible = False
        End If
        If linkRSS IsNot Nothing Then
            linkRSS.Visible = False
        End If

        If oIssues IsNot Nothing Then
            If oIssues.Count > 0 Then
                rptrIssues.DataSource = oIssues
                rptrIssues.DataBind()
            Else
                rptrIssues.Visible = False
            End If
        Else
            rptrIssues.Visible = False
        End If
        Return result
    End Function


    ''' <summary>
    ''' IsExport is Object and passes through CBool, so True, False, Nothing or a boolean string are
    ''' all accepted. The order is: load the articles, classify the modules, set up the links, read
    ''' the page number, bulk-load related data, drop role-restricted articles, then bind with or
    ''' without paging.
    ''' </summary>
    Public Function BindArticles(ByVal IsExport As Object) As Boolean
        Dim bHasError As Boolean = False
        Dim ArticleFilterMessage As String = ""
        ' ArticleFilterMessage is handed to LoadArticles along with the export flag. When it comes
        ' back non-empty, the paging branch appends it to SearchParams so the paging links keep
        ' the filter.
        LoadArticles(CBool(IsExport), ArticleFilterMessage)
        Dim oPublishingModuleController As New ControllerRalroRioModule
        ' Modules are matched by their name string. Names that match none of the five are ignored.
        ' If two modules share a name, the later one overwrites the earlier in the loop.
        RalroRioModules = oPublishingModuleController.GetRalroRioModules(ExternalPortalID)
        For Each objModule In RalroRioModules
            If objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Event.ToString Then
                EventModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Publish.ToString Then
                PublishModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.RalroRioContact.ToString Then
                ContactModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Universal.ToString Then
                UniversalModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Gallery.ToString Then
                GalleryModule = objModule
            End If
        Next

     
        ' The result is kept in ViewState through the UserCanEdit property.
        ' rptrArticles_ItemDataBound reads it to decide whether any edit icon may be drawn.
        UserCanEdit = Common.UserCanEditArticle(ExternalUserInfo, ExternalPortalID)

        If linkAdditionalUrl IsNot Nothing Then
            linkAdditionalUrl.Visible = False
            If settingInternalLink Then
                'Attempt to resolve the biz object place holders for the link and label
                If settingInternalLinkUrl IsNot Nothing Then
                    ' The setting holds a tab ID, and both empty and "-1" mean no page was picked.
                    ' Integer.Parse turns it into the tab that NavigateURL links to.
                    If settingInternalLinkUrl.Length > 0 And Not settingInternalLinkUrl.Equals("-1") Then
                        linkAdditionalUrl.Visible = True
                        linkAdditionalUrl.NavigateUrl = DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(settingInternalLinkUrl))
                    End If
                End If
                linkAdditionalUrl.Text = settingInternalLinkText
            End If
        End If


        If linkRSS IsNot Nothing Then
            linkRSS.Visible = False
            If settingRSSLink IsNot Nothing Then
                ' Same tab-ID convention as the additional link. Even with a valid tab, the link
                ' is hidden again when ListTabID is positive and the hide-RSS setting is on.
                If settingRSSLink.Length > 0 And Not settingRSSLink.Equals("-1") Then
                    linkRSS.Visible = True
                    linkRSS.NavigateUrl = DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(settingRSSLink))
                    'User can allow rss link or not - if its one the same page as the list then it should not display
                    If ListTabID > 0 And settingHideRSS = True Then
                        linkRSS.Visible = False
                    End If
                End If
            End If
        End If

        ' With Postback paging the page comes from the CurrentPage query string value and defaults
        ' to 1. In other modes PageNumber keeps what ViewState or the paging event stored.
        If settingPagingType = PagingControl.PagingType.Postback.ToString Then
            PageNumber = 1
            If Request.QueryString.Item("CurrentPage") <> "" Then
                PageNumber = Request.QueryString.Item("CurrentPage")
            End If
        End If

        'Load the list of articleids to a variable that we will split later to load credits,categories, tags etc.
        'This is to improve performance. There is 1 query to the database for for all the articels for each object

        Dim ArticleIds As String = ""
        ' Builds one comma-separated ID list so each kind of related data takes one query for all
        ' articles. For articles 12, 15 and 20 the loop gives "12,15,20," and the Trim removes the
        ' final comma. An empty list gives "".
        For Each objArticle As InfoArticle In oArticles
            ArticleIds &= objArticle.ArticleID.ToString & ","
        Next
        ArticleIds = ArticleIds.Trim(", ".ToCharArray)

        ' a page change binds again after Page_Load, so the lists of the first bind go
        oArticleTags.Clear()
        oArticleCategories.Clear()
        oArticleIssues.Clear()
        oRelatedArticles.Clear()
        oArticleAuthors.Clear()
        oArticleContributors.Clear()
        oEventLocations.Clear()

        ' Each bulk result is regrouped by ArticleID. The first row for an article creates its
        ' list and later rows append to it, so each list keeps the order in which the controller
        ' returned the rows.
        If TemplateHasTags Then
            Dim objArtilceTagController As New ControllerArticleTag()
            Dim oArticleTagList As List(Of InfoArticleTag) = objArtilceTagController.GetArticleTagsByArticleIDs(ArticleIds, ExternalPortalID)
            For Each objArticleTag As InfoArticleTag In oArticleTagList
                If oArticleTags.ContainsKey(objArticleTag.ArticleID) Then
                    oArticleTags(objArticleTag.ArticleID).Add(objArticleTag)
                Else
                    Dim oNewArticleTagList As New List(Of InfoArticleTag)
                    oNewArticleTagList.Add(objArticleTag)
                    oArticleTags.Add(objArticleTag.ArticleID, oNewArticleTagList)
                End If
            Next

        End If

        If TemplateHasCategories Then
            Dim objArtilceCategoryController As New ControllerArticleCategory()
            Dim oArticleCategoryList As List(Of InfoArticleCategory) = objArtilceCategoryController.GetArticleCategoriesByArticleIDs(ArticleIds, ExternalPortalID)
            For Each objArticleCategory As InfoArticleCategory In oArticleCategoryList
                If oArticleCategories.ContainsKey(objArticleCategory.ArticleID) Then
                    oArticleCategories(objArticleCategory.ArticleID).Add(objArticleCategory)
                Else
                    Dim oNewArticleCategoryList As New List(Of InfoArticleCategory)
                    oNewArticleCategoryList.Add(objArticleCategory)
                    oArticleCategories.Add(objArticleCategory.ArticleID, oNewArticleCategoryList)
                End If
            Next
        End If

        If TemplateHasIssues Then
            Dim objArtilceIssueController As New ControllerArticleIssue()
            Dim oArticleIssueList As List(Of InfoArticleIssue) = objArtilceIssueController.GetArticleIssuesByArticleIDs(ArticleIds, ExternalPortalID)
            For Each objArticleIssue As InfoArticleIssue In oArticleIssueList
                If oArticleIssues.ContainsKey(objArticleIssue.ArticleID) Then
                    oArticleIssues(objArticleIssue.ArticleID).Add(objArticleIssue)
                Else
                    Dim oNewArticleIssueList As New List(Of InfoArticleIssue)
                    oNewArticleIssueList.Add(objArticleIssue)
                    oArticleIssues.Add(objArticleIssue.ArticleID, oNewArticleIssueList)
                End If
            Next
        End If

        ' First collects the IDs of every related article, then fetches those articles in one
        ' call. Then it attaches each fetched article to every list article that points at it.
        If TemplateHasRelatedArticles Then
            Dim objRelatedArticleController As New ControllerArticleRelatedArticle()
            Dim oRelatedArticleList As List(Of InfoArticleRelatedArticle) = objRelatedArticleController.GetArticleRelatedArticlesByArticleIDs(ArticleIds, ExternalPortalID)
            Dim RelatedArticleIds As String = ""
            For Each objArticleRelated As InfoArticleRelatedArticle In oRelatedArticleList
                RelatedArticleIds &= objArticleRelated.RelatedArticleID.ToString & ","
            Next
            RelatedArticleIds = RelatedArticleIds.Trim(", ".ToCharArray)

            ' Fetching through GetArticlesWithFilters applies the same checks as the main list, so
            ' a related ID the filters drop never shows up. The results come back newest first by
            ' publish date.
            Dim oRelatedArticlesList As List(Of InfoArticle) = (New ControllerArticle).GetArticlesWithFilters(False, ExternalPortalID, Common.ListSettingsOrderBy.PublishDate.ToString, "DESC", "", "", "", False, RelatedArticleIds, True, True, False, -1, 1, Common.GetCurrentCulture)

            ' The outer loop runs over the fetched articles, so each article's related list keeps
            ' the newest-first order. An article related to two list articles is added to both
            ' lists.
            For Each objArticleRelated As InfoArticle In oRelatedArticlesList
                For Each objArticleRelatedArticle As InfoArticleRelatedArticle In oRelatedArticleList
                    If Not objArticleRelated.ArticleID = objArticleRelatedArticle.RelatedArticleID Then
                        Continue For
                    End If
                    If oRelatedArticles.ContainsKey(objArticleRelatedArticle.ArticleID) Then
                        oRelatedArticles(objArticleRelatedArticle.ArticleID).Add(objArticleRelated)
                    Else
                        Dim oNewRelatedArticlesList As New List(Of InfoArticle)
                        oNewRelatedArticlesList.Add(objArticleRelated)
                        oRelatedArticles.Add(objArticleRelatedArticle.ArticleID, oNewRelatedArticlesList)
                    End If
                Next
            Next

        End If

        ' Authors and contributors come from the same controller call and differ only in the
        ' AuthorshipType passed, so each person goes into the dictionary for their role.
        If TemplateHasAuthors Then
            Dim objArtilceAuthorContoller As New ControllerArticleAuthor()
            Dim oArticleAuthorList As List(Of InfoArticleAuthor) = objArtilceAuthorContoller.GetArticleAuthorsByArticleIDsandType(ArticleIds, CInt(Common.AuthorshipType.Author), ExternalPortalID)
            For Each objArticleAuthor As InfoArticleAuthor In oArticleAuthorList
                If oArticleAuthors.ContainsKey(objArticleAuthor.ArticleID) Then
                    oArticleAuthors(objArticleAuthor.ArticleID).Add(objArticleAuthor)
                Else
                    Dim oNewArticleAuthorList As New List(Of InfoArticleAuthor)
                    oNewArticleAuthorList.Add(objArticleAuthor)
                    oArticleAuthors.Add(objArticleAuthor.ArticleID, oNewArticleAuthorList)
                End If
            Next
        End If

        If TemplateHasContributors Then
            Dim objArtilceAuthorContoller As New ControllerArticleAuthor()
            Dim oArticleAuthorList As List(Of InfoArticleAuthor) = objArtilceAuthorContoller.GetArticleAuthorsByArticleIDsandType(ArticleIds, CInt(Common.AuthorshipType.Contributor), ExternalPortalID)
            For Each objArticleContributor As InfoArticleAuthor In oArticleAuthorList
                If oArticleContributors.ContainsKey(objArticleContributor.ArticleID) Then
                    oArticleContributors(objArticleContributor.ArticleID).Add(objArticleContributor)
                Else
                    Dim oNewArticleContributorList As New List(Of InfoArticleAuthor)
                    oNewArticleContributorList.Add(objArticleContributor)
                    oArticleContributors.Add(objArticleContributor.ArticleID, oNewArticleContributorList)
                End If
            Next
        End If

        ' Location data goes only to event articles: it finds their IDs, reads their two-way
        ' relations limited to the location module, then fetches the location articles.
        If TemplateHasLocations Then
            Dim objLocationModule As InfoRalroRioModule = oPublishingModuleController.GetRalroRioModuleByName(ControllerRalroRioModule.RalroRioModuleNames.Location.ToString, ExternalPortalID)
            ' Without a location module or an event module in this portal, the whole block is
            ' skipped and oEventLocations stays empty.
            If objLocationModule IsNot Nothing And EventModule IsNot Nothing Then
                Dim EventArticleIDs As String = ""
                Dim spacer As String = ""
                ' The spacer starts empty and becomes "," after the first ID, so no trailing comma
                ' has to be trimmed. Events 4 and 9 give "4,9".
                For Each objArticle As InfoArticle In oArticles
                    If objArticle.RalroRioModuleID = EventModule.RalroRioModuleID Then
                        EventArticleIDs &= spacer & objArticle.ArticleID.ToString
                        spacer = ","

                    End If
                Next
                If Not String.IsNullOrEmpty(EventArticleIDs) Then
                    Dim objRelatedArticleController As New ControllerArticleRelatedArticle()
                    Dim oRelatedArticleList As List(Of InfoArticleRelatedArticle) = objRelatedArticleController.GetArticleRelatedArticlesByArticleIDsForRalroRioModule(EventArticleIDs, Common.RelatedArticleTypes.BiWay, ExternalPortalID, objLocationModule.RalroRioModuleID)
                    spacer = ""
                    Dim LocationArticleIDs As String = ""
                    For Each objArticleRelated As InfoArticleRelatedArticle In oRelatedArticleList
                        LocationArticleIDs &= spacer & objArticleRelated.RelatedArticleID.ToString
                        spacer = ","
                    Next

                    ' Locations are fetched through the article filters, ordered by title
                    ' ascending, and limited to the location module's ID.
                    Dim oLocationList As List(Of InfoArticle) = (New ControllerArticle).GetArticlesWithFilters(False, ExternalPortalID, Common.ListSettingsOrderBy.Title.ToString, "ASC", "", "", "", False, LocationArticleIDs, True, True, False, -1, False, "", objLocationModule.RalroRioModuleID.ToString, 1, Common.GetCurrentCulture)

                    ' The inner loop runs over the title-ordered locations, so each event's list
                    ' follows title order. A related ID that the filtered fetch did not return is
                    ' skipped.
                    For Each objRelated As InfoArticleRelatedArticle In oRelatedArticleList
                        For Each objLocation As InfoArticle In oLocationList
                            If Not objRelated.RelatedArticleID = objLocation.ArticleID Then
                                Continue For
                            End If

                            If Not oEventLocations.ContainsKey(objRelated.ArticleID) Then
                                Dim oNewEventLocationList As New List(Of InfoArticle)
                                oNewEventLocationList.Add(objLocation)
                                oEventLocations.Add(objRelated.ArticleID, oNewEventLocationList)
                            Else
                                oEventLocations(objRelated.ArticleID).Add(objLocation)
                            End If
                        Next
                    Next
                End If
            End If
        End If

        ' articles limited to roles are left out before the paging counts them
        Dim oNonAuthenticationViewableArticles As New List(Of InfoArticle)
        ' Only articles flagged RequiredAuthorizationForList are checked against the user. They
        ' are collected first and removed afterwards, because removing from oArticles while For
        ' Each is enumerating it would throw InvalidOperationException.
        For Each objArticle In oArticles
            If objArticle.RequiredAuthorizationForList Then
                If Not Common.UserCanViewArticle(ExternalUserInfo, ExternalPortalID, objArticle.ArticleID) Then
                    oNonAuthenticationViewableArticles.Add(objArticle)
                End If
            End If
        Next
        For Each objArticle In oNonAuthenticationViewableArticles
            oArticles.Remove(objArticle)
        Next
        ' Paging is used only when paging is enabled and there are more articles than fit on one
        ' page. Otherwise the whole list is bound and both paging controls are hidden. VB's And
        ' evaluates both sides.
        If oArticles.Count > settingArticlesPerPage And settingEnablePaging = True Then
            'add a common paging skin to the page
            Common.RegisterPagingTheme(Page, settingPagingTheme)


            'Autopaging requires that we cheat a little...if we want the page to display correctly (always showing a particular number of articles
            'no matter if the current page is showing the last page) then paged datasource must think we have more articles than we actually have
            'So instead of binding the articles to each page, we bind list of empty articles to the previous pages
            'e.g. if autopaging is every 3 articles, if there are 4 articles, there should be 2 pages
            'For page 1, we insert 2 blank articles and the real 2 articles
            'This allows us to use the same article list template (that shows 2 cols for example) for all the pages 
            Dim i As Integer = 0
            ' Traced: 3 per page and 7 articles give 3 blanks plus 7, which is 10 items.
            ' Zero-based page index 0 holds only the blanks. PageNumber 1 shows articles 1 to 3,
            ' PageNumber 2 shows 4 to 6, and PageNumber 3 shows article 7 alone.
            Dim oFakeArticles As New List(Of InfoArticle)
            For i = 0 To settingArticlesPerPage - 1
                oFakeArticles.Add(New InfoArticle(True))
            Next

            Dim objPagedDataSource As New System.Web.UI.WebControls.PagedDataSource
            oFakeArticles.AddRange(oArticles)
            objPagedDataSource.DataSource = oFakeArticles
            objPagedDataSource.AllowPaging = True
            objPagedDataSource.PageSize = settingArticlesPerPage
            ' CurrentPageIndex is zero-based while PageNumber starts at 1. The padding page of
            ' blanks lines up the two without subtracting one.
            objPagedDataSource.CurrentPageIndex = PageNumber

            ' The paging controls get the real article count, not the padded count, so they offer
            ' exactly as many pages as the real articles fill.
            If ctlPagingControl IsNot Nothing Then
                ctlPagingControl.PageSize = settingArticlesPerPage
                ctlPagingControl.CurrentPage = PageNumber
                ctlPagingControl.TabID = TabId
                ctlPagingControl.TotalRecords = oArticles.Count
            ElseIf pfPagingControl IsNot Nothing Then
                pfPagingControl.ItemsPerPage = settingArticlesPerPage
                pfPagingControl.CurrentPage = PageNumber
                pfPagingControl.NumberOfItems = oArticles.Count
            End If

            ' A non-empty value gains a separator before the filter message is added. For example
            ' "tagid/5" becomes "tagid/5/" and then "tagid/5/" plus the message. An empty value
            ' gets the message without a leading "/".
            If Not SearchParams.Trim = "" Then
                SearchParams = SearchParams & "/"
            End If

            SearchParams = SearchParams.Trim

            If Not String.IsNullOrEmpty(ArticleFilterMessage) Then
                SearchParams = SearchParams & ArticleFilterMessage
            End If


            ' Query string parameters are assigned only when something is left after trimming.
            ' With no search or filter, the paging controls keep their own defaults.
            If Not SearchParams.Trim = "" Then
                If ctlPagingControl IsNot Nothing Then
                    ctlPagingControl.QuerystringParams = SearchParams.Trim
                End If
                If pfPagingControl IsNot Nothing Then
                    pfPagingControl.QuerystringParams = SearchParams.Trim
                End If

            End If


            ' Each page of the data source is exactly PageSize items from the padded list, so the
            ' current page holds only real articles.
            If objPagedDataSource IsNot Nothing Then
                If objPagedDataSource.Count > 0 Then

                    rptrArticles.DataSource = objPagedDataSource
                    rptrArticles.DataBind()
                Else
                    rptrArticles.Visible = False
                End If
            Else
                rptrArticles.Visible = False
            End If
        Else
            ' Without paging, every remaining article is bound at once and the paging controls are
            ' hidden just below.
            If oArticles IsNot Nothing Then
                If oArticles.Count > 0 Then
                    'render the artilces on the current page
                    rptrArticles.DataSource = oArticles
                    rptrArticles.DataBind()
                Else
                    rptrArticles.Visible = False
                End If
            Else
                rptrArticles.Visible = False
            End If

            If ctlPagingControl IsNot Nothing Then
                ctlPagingControl.Visible = False
            End If
            If pfPagingControl IsNot Nothing Then
                pfPagingControl.Visible = False
            End If
        End If
        Return bHasError
    End Function

    ''' <summary>
    ''' Loads the one article named by ArticleID and renders it through rptrArticle. It uses the
    ''' same link, related-data and paging steps as BindArticles. ArticleFilterMessage stays ""
    ''' here, so only SearchParams reaches the paging links.
    ''' </summary>
    Public Function BindArticle(ByVal IsExport As Object) As Boolean
        Dim bHasError As Boolean = False
        Dim ArticleFilterMessage As String = ""
        'checks for article view restrictions, date restrictions and other settings
        Dim objLoader As New ControllerArticle

        ' The ArticleID argument limits the result to one article, and "NONE" asks for no
        ' particular ordering. The same controller call enforces the view and date restrictions.
        oArticles = objLoader.GetArticlesWithFilters(False, ExternalPortalID, "NONE", "ASC", "", "", "", False, ArticleID, Common.GetCurrentCulture)
        Dim oPublishingModuleController As New ControllerRalroRioModule
        RalroRioModules = oPublishingModuleController.GetRalroRioModules(ExternalPortalID)

        For Each objModule In RalroRioModules
            If objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Event.ToString Then
                EventModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Publish.ToString Then
                PublishModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.RalroRioContact.ToString Then
                ContactModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Universal.ToString Then
                UniversalModule = objModule
            ElseIf objModule.RalroRioModuleName = ControllerRalroRioModule.RalroRioModuleNames.Gallery.ToString Then
                GalleryModule = objModule
            End If
        Next

        ' The loaded list is cached under the portal and this module's ID.
        RalroRio.DNN.Modules.Publishing.Caching.ListCaching.PutModuleArticleListInCache(ExternalPortalID, oArticles, ModuleId)
        
        UserCanEdit = Common.UserCanEditArticle(ExternalUserInfo, ExternalPortalID)

        If linkAdditionalUrl IsNot Nothing Then
            linkAdditionalUrl.Visible = False
            If settingInternalLink Then
                'Attempt to resolve the biz object place holders for the link and label
                If settingInternalLinkUrl IsNot Nothing Then
                    If settingInternalLinkUrl.Length > 0 And Not settingInternalLinkUrl.Equals("-1") Then
                        linkAdditionalUrl.Visible = True
                        linkAdditionalUrl.NavigateUrl = DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(settingInternalLinkUrl))
                    End If
                End If
                linkAdditionalUrl.Text = settingInternalLinkText
            End If
        End If

        If linkRSS IsNot Nothing Then
            linkRSS.Visible = False
            If settingRSSLink IsNot Nothing Then
                If settingRSSLink.Length > 0 And Not settingRSSLink.Equals("-1") Then
                    linkRSS.Visible = True
                    linkRSS.NavigateUrl = DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(settingRSSLink))
                    'User can allow rss link or not - if its one the same page as the list then it should not display
                    If ListTabID > 0 And settingHideRSS = True Then
                        linkRSS.Visible = False
                    End If
                End If
            End If
        End If

        If settingPagingType = PagingControl.PagingType.Postback.ToString Then
            PageNumber = 1
            If Request.QueryString.Item("CurrentPage") <> "" Then
                PageNumber = Request.QueryString.Item("CurrentPage")
            End If
        End If

        'Load the list of articleids to a variable that we will split later to load credits,categories, tags etc.
        'This is to improve performance. There is 1 query to the database for for all the articels for each object
        Dim ArticleIds As String = ""
        ' Same ID-list construction as in BindArticles. With a single article, this is just that
        ' article's ID.
        For Each objArticle As InfoArticle In oArticles
            ArticleIds &= objArticle.ArticleID.ToString & ","
        Next
        ArticleIds = ArticleIds.Trim(", ".ToCharArray)


        If TemplateHasTags Then
            Dim objArtilceTagController As New ControllerArticleTag()
            Dim oArticleTagList As List(Of InfoArticleTag) = objArtilceTagController.GetArticleTagsByArticleIDs(ArticleIds, ExternalPortalID)
            For Each objArticleTag As InfoArticleTag In oArticleTagList
                If oArticleTags.ContainsKey(objArticleTag.ArticleID) Then
                    oArticleTags(objArticleTag.ArticleID).Add(objArticleTag)
                Else
                    Dim oNewArticleTagList As New List(Of InfoArticleTag)
                    oNewArticleTagList.Add(objArticleTag)
                    oArticleTags.Add(objArticleTag.ArticleID, oNewArticleTagList)
                End If
            Next
        End If

        If TemplateHasCategories Then
            Dim objArtilceCategoryController As New ControllerArticleCategory()
            Dim oArticleCategoryList As List(Of InfoArticleCategory) = objArtilceCategoryController.GetArticleCategoriesByArticleIDs(ArticleIds, ExternalPortalID)
            For Each objArticleCategory As InfoArticleCategory In oArticleCategoryList
                If oArticleCategories.ContainsKey(objArticleCategory.ArticleID) Then
                    oArticleCategories(objArticleCategory.ArticleID).Add(objArticleCategory)
                Else
                    Dim oNewArticleCategoryList As New List(Of InfoArticleCategory)
                    oNewArticleCategoryList.Add(objArticleCategory)
                    oArticleCategories.Add(objArticleCategory.ArticleID, oNewArticleCategoryList)
                End If
            Next
        End If

        If TemplateHasIssues Then
            Dim objArtilceIssueController As New ControllerArticleIssue()
            Dim oArticleIssueList As List(Of InfoArticleIssue) = objArtilceIssueController.GetArticleIssuesByArticleIDs(ArticleIds, ExternalPortalID)
            For Each objArticleIssue As InfoArticleIssue In oArticleIssueList
                If oArticleIssues.ContainsKey(objArticleIssue.ArticleID) Then
                    oArticleIssues(objArticleIssue.ArticleID).Add(objArticleIssue)
                Else
                    Dim oNewArticleIssueList As New List(Of InfoArticleIssue)
                    oNewArticleIssueList.Add(objArticleIssue)
                    oArticleIssues.Add(objArticleIssue.ArticleID, oNewArticleIssueList)
                End If
            Next
        End If


        If TemplateHasRelatedArticles Then
            Dim objRelatedArticleController As New ControllerArticleRelatedArticle()
            Dim oRelatedArticleList As List(Of InfoArticleRelatedArticle) = objRelatedArticleController.GetArticleRelatedArticlesByArticleIDs(ArticleIds, ExternalPortalID)
            Dim RelatedArticleIds As String = ""
            For Each objArticleRelated As InfoArticleRelatedArticle In oRelatedArticleList
                RelatedArticleIds &= objArticleRelated.RelatedArticleID.ToString & ","
            Next
            RelatedArticleIds = RelatedArticleIds.Trim(", ".ToCharArray)

            Dim oRelatedArticlesList As List(Of InfoArticle) = (New ControllerArticle).GetArticlesWithFilters(False, ExternalPortalID, Common.ListSettingsOrderBy.PublishDate.ToString, "DESC", "", "", "", False, RelatedArticleIds, True, True, False, -1, 1, Common.GetCurrentCulture)

            For Each objArticleRelated As InfoArticle In oRelatedArticlesList
                For Each objArticleRelatedArticle As InfoArticleRelatedArticle In oRelatedArticleList
                    If Not objArticleRelated.ArticleID = objArticleRelatedArticle.RelatedArticleID Then
                        Continue For
                    End If
                    If oRelatedArticles.ContainsKey(objArticleRelatedArticle.ArticleID) Then
                        oRelatedArticles(objArticleRelatedArticle.ArticleID).Add(objArticleRelated)
                    Else
                        Dim oNewRelatedArticlesList As New List(Of InfoArticle)
                        oNewRelatedArticlesList.Add(objArticleRelated)
                        oRelatedArticles.Add(objArticleRelatedArticle.ArticleID, oNewRelatedArticlesList)
                    End If
                Next
            Next
        End If

        If TemplateHasAuthors Then
            Dim objArtilceAuthorContoller As New ControllerArticleAuthor()
            Dim oArticleAuthorList As List(Of InfoArticleAuthor) = objArtilceAuthorContoller.GetArticleAuthorsByArticleIDsandType(ArticleIds, CInt(Common.AuthorshipType.Author), ExternalPortalID)
            For Each objArticleAuthor As InfoArticleAuthor In oArticleAuthorList
                If oArticleAuthors.ContainsKey(objArticleAuthor.ArticleID) Then
                    oArticleAuthors(objArticleAuthor.ArticleID).Add(objArticleAuthor)
                Else
                    Dim oNewArticleAuthorList As New List(Of InfoArticleAuthor)
                    oNewArticleAuthorList.Add(objArticleAuthor)
                    oArticleAuthors.Add(objArticleAuthor.ArticleID, oNewArticleAuthorList)
                End If
            Next
        End If

        If TemplateHasContributors Then
            Dim objArtilceAuthorContoller As New ControllerArticleAuthor()
            Dim oArticleAuthorList As List(Of InfoArticleAuthor) = objArtilceAuthorContoller.GetArticleAuthorsByArticleIDsandType(ArticleIds, CInt(Common.AuthorshipType.Contributor), ExternalPortalID)
            For Each objArticleContributor As InfoArticleAuthor In oArticleAuthorList
                If oArticleContributors.ContainsKey(objArticleContributor.ArticleID) Then
                    oArticleContributors(objArticleContributor.ArticleID).Add(objArticleContributor)
                Else
                    Dim oNewArticleContributorList As New List(Of InfoArticleAuthor)
                    oNewArticleContributorList.Add(objArticleContributor)
                    oArticleContributors.Add(objArticleContributor.ArticleID, oNewArticleContributorList)
                End If
            Next
        End If

        ' Event-location lookup identical to BindArticles. It runs only when the loaded article
        ' belongs to the event module.
        If TemplateHasLocations Then
            Dim objLocationModule As InfoRalroRioModule = oPublishingModuleController.GetRalroRioModuleByName(ControllerRalroRioModule.RalroRioModuleNames.Location.ToString, ExternalPortalID)
            If objLocationModule IsNot Nothing And EventModule IsNot Nothing Then
                Dim EventArticleIDs As String = ""
                Dim spacer As String = ""
                For Each objArticle As InfoArticle In oArticles
                    If objArticle.RalroRioModuleID = EventModule.RalroRioModuleID Then
                        EventArticleIDs &= spacer & objArticle.ArticleID.ToString
                        spacer = ","

                    End If
                Next
                If Not String.IsNullOrEmpty(EventArticleIDs) Then
                    Dim objRelatedArticleController As New ControllerArticleRelatedArticle()
                    Dim oRelatedArticleList As List(Of InfoArticleRelatedArticle) = objRelatedArticleController.GetArticleRelatedArticlesByArticleIDsForRalroRioModule(EventArticleIDs, Common.RelatedArticleTypes.BiWay, ExternalPortalID, objLocationModule.RalroRioModuleID)
                    spacer = ""
                    Dim LocationArticleIDs As String = ""
                    For Each objArticleRelated As InfoArticleRelatedArticle In oRelatedArticleList
                        LocationArticleIDs &= spacer & objArticleRelated.RelatedArticleID.ToString
                        spacer = ","
                    Next

                    Dim oLocationList As List(Of InfoArticle) = (New ControllerArticle).GetArticlesWithFilters(False, ExternalPortalID, Common.ListSettingsOrderBy.Title.ToString, "ASC", "", "", "", False, LocationArticleIDs, True, True, False, -1, False, "", objLocationModule.RalroRioModuleID.ToString, 1, Common.GetCurrentCulture)

                    For Each objRelated As InfoArticleRelatedArticle In oRelatedArticleList
                        For Each objLocation As InfoArticle In oLocationList
                            If Not objRelated.RelatedArticleID = objLocation.ArticleID Then
                                Continue For
                            End If

                            If Not oEventLocations.ContainsKey(objRelated.ArticleID) Then
                                Dim oNewEventLocationList As New List(Of InfoArticle)
                                oNewEventLocationList.Add(objLocation)
                                oEventLocations.Add(objRelated.ArticleID, oNewEventLocationList)
                            Else
                                oEventLocations(objRelated.ArticleID).Add(objLocation)
                            End If
                        Next
                    Next
                End If
            End If
        End If

        ' The padding and page-index arithmetic is the same as in BindArticles, but the result
        ' goes to rptrArticle.
        If oArticles.Count > settingArticlesPerPage And settingEnablePaging = True Then
            'add a common paging skin to the page
            Common.RegisterPagingTheme(Page, settingPagingTheme)


            'Autopaging requires that we cheat a little...if we want the page to display correctly (always showing a particular number of articles
            'no matter if the current page is showing the last page) then paged datasource must think we have more articles than we actually have
            'So instead of binding the articles to each page, we bind list of empty articles to the previous pages
            'e.g. if autopaging is every 3 articles, if there are 4 articles, there should be 2 pages
            'For page 1, we insert 2 blank articles and the real 2 articles
            'This allows us to use the same article list template (that shows 2 cols for example) for all the pages 
            Dim i As Integer = 0
            Dim oFakeArticles As New List(Of InfoArticle)
            For i = 0 To settingArticlesPerPage - 1
                oFakeArticles.Add(New InfoArticle(True))
            Next

            Dim objPagedDataSource As New System.Web.UI.WebControls.PagedDataSource
            oFakeArticles.AddRange(oArticles)
            objPagedDataSource.DataSource = oFakeArticles
            objPagedDataSource.AllowPaging = True
            objPagedDataSource.PageSize = settingArticlesPerPage
            objPagedDataSource.CurrentPageIndex = PageNumber

            If ctlPagingControl IsNot Nothing Then
                ctlPagingControl.PageSize = settingArticlesPerPage
                ctlPagingControl.CurrentPage = PageNumber
                ctlPagingControl.TabID = TabId
                ctlPagingControl.TotalRecords = oArticles.Count
            ElseIf pfPagingControl IsNot Nothing Then
                pfPagingControl.ItemsPerPage = settingArticlesPerPage
                pfPagingControl.CurrentPage = PageNumber
                pfPagingControl.NumberOfItems = oArticles.Count
            End If

            If Not SearchParams.Trim = "" Then
                SearchParams = SearchParams & "/"
            End If

            SearchParams = SearchParams.Trim


            If Not String.IsNullOrEmpty(ArticleFilterMessage) Then
                SearchParams = SearchParams & ArticleFilterMessage
            End If


            If Not SearchParams.Trim = "" Then
                If ctlPagingControl IsNot Nothing Then
                    ctlPagingControl.QuerystringParams = SearchParams.Trim
                End If
                If pfPagingControl IsNot Nothing Then
                    pfPagingControl.QuerystringParams = SearchParams.Trim
                End If
            End If

            If objPagedDataSource IsNot Nothing Then
                If objPagedDataSource.Count > 0 Then

                    rptrArticle.DataSource = objPagedDataSource
                    rptrArticle.DataBind()
                Else
                    rptrArticle.Visible = False
                End If
            Else
                rptrArticle.Visible = False
            End If
        Else
            If oArticles IsNot Nothing Then
                If oArticles.Count > 0 Then
                    'render the artilces on the current page
                    Dim oNonAuthenticationViewableArticles As New List(Of InfoArticle)
                    ' Articles the user may not view are collected, then removed after the loop,
                    ' so the list is not changed while it is being enumerated.
                    For Each objArticle In oArticles
                        If objArticle.RequiredAuthorizationForList Then
                            If Not Common.UserCanViewArticle(ExternalUserInfo, ExternalPortalID, objArticle.ArticleID) Then
                                oNonAuthenticationViewableArticles.Add(objArticle)
                            End If
                        End If
                    Next
                    For Each objArticle In oNonAuthenticationViewableArticles
                        oArticles.Remove(objArticle)
                    Next
                    rptrArticle.DataSource = oArticles
                    rptrArticle.DataBind()
                Else
                    rptrArticle.Visible = False
                End If
            Else
                rptrArticles.Visible = False
            End If

            If ctlPagingControl IsNot Nothing Then
                ctlPagingControl.Visible = False
            End If
            If pfPagingControl IsNot Nothing Then
                pfPagingControl.Visible = False
            End If

        End If
        Return bHasError
    End Function

    ''' <summary>
    ''' Its signature fits Predicate(Of InfoArticle), so for example oArticles.Find(AddressOf
    ''' PredicateArticle) returns the entry whose ID equals ArticleID.
    ''' </summary>
    Public Function PredicateArticle(ByVal article As RalroRio.DNN.Modules.Publishing.DAL.InfoArticle) As Boolean
        Return (article.ArticleID = Me.ArticleID)
    End Function

    ''' <summary>
    ''' Attached in Page_Init. Page_Load has already bound with the old page. Storing the new page
    ''' in the ViewState-backed PageNumber before rebinding makes this second bind replace the
    ''' repeater contents with the chosen page.
    ''' </summary>
    Protected Sub pfPagingControl_PagingEvent(ByVal sender As Object, ByVal e As EventArgs)
        'Get the page number causing the event
        PageNumber = CType(sender, PagingControl).CurrentPage

        Try
            BindArticles(False)
        Catch exc As Exception    'Module failed to load
            ProcessModuleLoadException("Error Loading the Article List:", Me, exc, True)
        End Try
    End Sub

    ''' <summary>
    ''' Kept in ViewState so the chosen page survives postbacks. It reads 1 on a first request.
    ''' </summary>
    Public Property PageNumber() As Integer
        Get
            If ViewState("PageNumber") IsNot Nothing Then
                Return CType(ViewState("PageNumber"), Integer)
            Else
                Return 1
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("PageNumber") = Value
        End Set
    End Property

    ''' <summary>
    ''' Priority order for the template: the list module's own detail template, then the content
    ''' type's template, then priorityTemplate. Example: no module template and content type 7 with
    ''' template "Full" gives "Full". With content type 0 and priority "Brief", the result is
    ''' "Brief".
    ''' </summary>
    Protected Sub getDetailTemplate(ByVal priorityTemplate As String, ByVal ContentTypeID As Integer)
        Dim DetailLocationSet As Boolean = False 'if detail template is set then the detail page is set as well - so detail location is skipped
        If Not String.IsNullOrEmpty(ListModuleDetailTemplate) Then
            ArticleDetailsTemplate = ListModuleDetailTemplate
        ElseIf ContentTypeID > 0 Then
            Dim objController As New ControllerContentType
            Dim objContentType As InfoContentType = objController.GetContentType(ContentTypeID, ExternalPortalID)
            ' On the content-type path, the detail page is resolved from the same content type
            ' record. DetailLocationSet then stops a second location lookup below.
            getDetailLocation(AuthCatDetailLocation, objContentType.DetailTabID)
            DetailLocationSet = True
            ' A content type with a blank template leaves ArticleDetailsTemplate as it was (empty
            ' after the per-item reset). In that case priorityTemplate is not consulted.
            If Not String.IsNullOrEmpty(objContentType.DetailTemplate.Trim) Then
                ArticleDetailsTemplate = objContentType.DetailTemplate.Trim
            End If
        ElseIf Not String.IsNullOrEmpty(priorityTemplate.Trim) Then
            ArticleDetailsTemplate = priorityTemplate.Trim
        End If
        ' Every path except the content-type path resolves the location separately. ContentTypeID
        ' still gets a chance to supply the detail tab there.
        If Not DetailLocationSet Then
            getDetailLocationWithContentTypeID(AuthCatDetailLocation, ContentTypeID)
        End If

    End Sub

    ''' <summary>
    ''' Priority order: list module location, then the content type's detail tab, then
    ''' priorityDetailLocation, then the global default. When ContentTypeID is positive but its
    ''' DetailTabID is not, the location stays unchanged, which is 0 after the per-item reset.
    ''' </summary>
    Protected Sub getDetailLocationWithContentTypeID(ByVal priorityDetailLocation As Integer, ByVal ContentTypeID As Integer)
        If ListModuleDetailLocation > 0 Then
            ArticleDetailsLocation = ListModuleDetailLocation
        ElseIf ContentTypeID > 0 Then
            Dim objController As New ControllerContentType
            Dim objContentType As InfoContentType = objController.GetContentType(ContentTypeID, ExternalPortalID)
            If objContentType.DetailTabID > 0 Then
                ArticleDetailsLocation = objContentType.DetailTabID
            End If
        ElseIf priorityDetailLocation > 0 Then
            ArticleDetailsLocation = priorityDetailLocation
        Else
            ArticleDetailsLocation = GlobalArticleDetailsLocation
        End If
    End Sub

    ''' <summary>
    ''' Same priority as getDetailLocationWithContentTypeID, but with the content type's tab already
    ''' known. Example: module location 0, content type tab 57 and priority 40 give 57. With the
    ''' content type tab at 0 as well, the result is 40.
    ''' </summary>
    Protected Sub getDetailLocation(ByVal priorityDetailLocation As Integer, ByVal ContentTpeDetailLocation As Integer)
        If ListModuleDetailLocation > 0 Then
            ArticleDetailsLocation = ListModuleDetailLocation
        ElseIf ContentTpeDetailLocation > 0 Then
            ArticleDetailsLocation = ContentTpeDetailLocation
        ElseIf priorityDetailLocation > 0 Then
            ArticleDetailsLocation = priorityDetailLocation
        Else
            ArticleDetailsLocation = GlobalArticleDetailsLocation
        End If
    End Sub
#End Region

#Region "Item Data Bound"

    ''' <summary>
    ''' It has no Handles clause, so it runs only if the repeater's markup or derived code attaches
    ''' it. Header items are ignored. Only data rows are filled, and every placeholder is optional.
    ''' </summary>
    Protected Sub rptrCategories_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        Dim objCategory As InfoCategory
        Dim objCommonFriendlyUrls As CommonFriendlyUrls


        If e.Item.ItemType = ListItemType.Header Then
        ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            objCategory = CType(e.Item.DataItem, InfoCategory)

            objCommonFriendlyUrls = New CommonFriendlyUrls

            Dim strFriendlyUrlTitle As String
            ' Category links point to the list module's detail tab when one is set, otherwise to
            ' the current tab.
            If ListModuleDetailLocation > 0 Then
                strFriendlyUrlTitle = objCommonFriendlyUrls.GetFriendlyUrlTitle(objCategory, ListModuleDetailLocation, ExternalPortalID)
            Else
                strFriendlyUrlTitle = objCommonFriendlyUrls.GetFriendlyUrlTitle(objCategory, TabId, ExternalPortalID)
            End If
            If Not e.Item.FindControl("hyplnk_Category_Image") Is Nothing Then
                Dim hyplnk_Category_Link As HyperLink = CType(e.Item.FindControl("hyplnk_Category_Image"), HyperLink)
                If Not hyplnk_Category_Link Is Nothing Then
                    hyplnk_Category_Link.NavigateUrl = strFriendlyUrlTitle
                End If
            End If

            If Not e.Item.FindControl("imgCategoryImage") Is Nothing Then
                Dim imgCategoryImage As System.Web.UI.HtmlControls.HtmlImage = CType(e.Item.FindControl("imgCategoryImage"), Global.System.Web.UI.HtmlControls.HtmlImage)
                If Not objCategory.Image Is Nothing Then
                    If objCategory.Image.Length > 0 Then
                        imgCategoryImage.Visible = True

                        ' settingResizeImages is a string compared case-insensitively with "true".
                        ' When it matches, the image goes through a resize handler, or through the
                        ' crop handler if cropping is on, with the configured height, width and
                        ' portal ID in the URL.
                        If settingResizeImages.ToLower() = "true" Then
                            If settingCropImages Then
                                imgCategoryImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "Image") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            Else
                                imgCategoryImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageresize.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "Image") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            End If

                        Else
                            imgCategoryImage.Src = DataBinder.Eval(e.Item.DataItem, "Image")
                        End If
                        imgCategoryImage.Alt = objCategory.CategoryName
                    Else
                        imgCategoryImage.Visible = False
                    End If
                Else
                    imgCategoryImage.Visible = False
                End If
            End If

            ' A new hyperlink is added to the panel each time the item is bound. It carries the
            ' same friendly URL as the image link.
            If Not e.Item.FindControl("pnlCategoryName") Is Nothing Then
                Dim pnlCategoryName As Panel = CType(e.Item.FindControl("pnlCategoryName"), Panel)

                Dim hyplnk_CategoryLink As New HyperLink
                hyplnk_CategoryLink.Text = objCategory.CategoryName
                hyplnk_CategoryLink.NavigateUrl = strFriendlyUrlTitle

                pnlCategoryName.Controls.Add(hyplnk_CategoryLink)
            End If


            ' When the read-full-article setting is off, the link is hidden instead of being left
            ' empty.
            If Not e.Item.FindControl("hyplnk_ReadFullArticle") Is Nothing Then
                Dim hyplnk_ReadFullArticle As HyperLink = CType(e.Item.FindControl("hyplnk_ReadFullArticle"), HyperLink)
                If Not hyplnk_ReadFullArticle Is Nothing Then
                    If settingReadFullArticleLink Then
                        hyplnk_ReadFullArticle.Text = settingReadFullArticleLinkText
                        hyplnk_ReadFullArticle.NavigateUrl = strFriendlyUrlTitle
                    Else
                        hyplnk_ReadFullArticle.Visible = False
                    End If

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Mirrors rptrCategories_ItemDataBound for issues, using the issue's full-size image and name.
    ''' It also needs an external ItemDataBound hookup.
    ''' </summary>
    Protected Sub rptrIssues_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        Dim objIssue As InfoIssue
        Dim objCommonFriendlyUrls As CommonFriendlyUrls


        If e.Item.ItemType = ListItemType.Header Then
        ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            objIssue = CType(e.Item.DataItem, InfoIssue)
            objCommonFriendlyUrls = New CommonFriendlyUrls

            Dim strFriendlyUrlTitle As String
            If ListModuleDetailLocation > 0 Then
                strFriendlyUrlTitle = objCommonFriendlyUrls.GetFriendlyUrlTitle(objIssue, ListModuleDetailLocation, ExternalPortalID)
            Else
                strFriendlyUrlTitle = objCommonFriendlyUrls.GetFriendlyUrlTitle(objIssue, TabId, ExternalPortalID)
            End If

            If Not e.Item.FindControl("hyplnk_Issue_Image") Is Nothing Then
                Dim hyplnk_Issue_Image As HyperLink = CType(e.Item.FindControl("hyplnk_Issue_Image"), HyperLink)
                If Not hyplnk_Issue_Image Is Nothing Then
                    hyplnk_Issue_Image.NavigateUrl = strFriendlyUrlTitle
                End If
            End If

            If Not e.Item.FindControl("imgIssueImage") Is Nothing Then
                Dim imgIssueImage As System.Web.UI.HtmlControls.HtmlImage = CType(e.Item.FindControl("imgIssueImage"), Global.System.Web.UI.HtmlControls.HtmlImage)
                ' The image is shown only when FullSizeImage is non-empty, and the same resize and
                ' crop rules as category images apply.
                If Not objIssue.FullSizeImage Is Nothing Then
                    If objIssue.FullSizeImage.Length > 0 Then
                        imgIssueImage.Visible = True
                        If settingResizeImages.ToLower() = "true" Then
                            If settingCropImages Then
                                imgIssueImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "FullSizeImage") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            Else
                                imgIssueImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageresize.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "FullSizeImage") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            End If

                        Else
                            imgIssueImage.Src = DataBinder.Eval(e.Item.DataItem, "FullSizeImage")
                        End If
                        imgIssueImage.Alt = objIssue.FullSizeImage
                    Else
                        imgIssueImage.Visible = False
                    End If
                Else
                    imgIssueImage.Visible = False
                End If
            End If

            If Not e.Item.FindControl("pnlIssueName") Is Nothing Then
                Dim pnlIssueName As Panel = CType(e.Item.FindControl("pnlIssueName"), Panel)

                Dim hyplnk_IssueLink As New HyperLink
                hyplnk_IssueLink.Text = objIssue.IssueName
                hyplnk_IssueLink.NavigateUrl = strFriendlyUrlTitle

                pnlIssueName.Controls.Add(hyplnk_IssueLink)
            End If

            ' Text-only variant of the issue name, for templates that do not want it linked.
            If Not e.Item.FindControl("pnlIssueNameText") Is Nothing Then
                Dim pnlIssueName As Panel = CType(e.Item.FindControl("pnlIssueNameText"), Panel)
                Dim litIssueName As New Literal
                litIssueName.Text = objIssue.IssueName
                pnlIssueName.Controls.Add(litIssueName)
            End If


            If Not e.Item.FindControl("hyplnk_ReadFullArticle") Is Nothing Then
                Dim hyplnk_ReadFullArticle As HyperLink = CType(e.Item.FindControl("hyplnk_ReadFullArticle"), HyperLink)
                If Not hyplnk_ReadFullArticle Is Nothing Then
                    If settingReadFullArticleLink Then
                        hyplnk_ReadFullArticle.Text = settingReadFullArticleLinkText
                        hyplnk_ReadFullArticle.NavigateUrl = strFriendlyUrlTitle
                    Else
                        hyplnk_ReadFullArticle.Visible = False
                    End If

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Per data row it resolves the detail template and page, builds the article URL and target
    ''' once, then fills whichever placeholders the template declares. It relies on the module
    ''' fields filled by the most recent bind.
    ''' </summary>
    Protected Sub rptrArticles_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)

        If e.Item.ItemType = ListItemType.Header Then
        ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objSettings As New ControllerGlobalSettings
            Dim ArticleLinkTarget As String = ""
            Dim articleLinkUrl As String = ""
            Dim objArticle As RalroRio.DNN.Modules.Publishing.DAL.infoArticle = CType(e.Item.DataItem, RalroRio.DNN.Modules.Publishing.DAL.infoArticle)
            ' Both values must be reset because getDetailTemplate and the location helpers assign
            ' only when a source supplies a value. Without the reset, a previous item's template
            ' or page would carry over.
            ArticleDetailsTemplate = ""
            ArticleDetailsLocation = 0 'reset on each item rendered
            getDetailTemplate(AuthCatDetailTemplate.Trim, objArticle.ContentTypeID)
            ArticleDetailsTemplate = ArticleDetailsTemplate.Trim

            ' Gallery articles link to the gallery detail tab, and all others go through the
            ' general link builder with video player settings.
            If objArticle.RalroRioModuleID = GalleryModule.RalroRioModuleID Then
                ' When no gallery tab is configured, the portal default is read once into the
                ' inherited field. Later items see a positive value and skip the lookup.
                If settingGalleryDetailTabID <= 0 Then
                    Dim strTabID As String = objSettings.GetGlobalSettingLogical(PortalId, Common.GlobalSettingsKeys.DefaultGalleryDetailsPage)
                    If Not String.IsNullOrEmpty(strTabID) Then
                        settingGalleryDetailTabID = strTabID
                    End If
                End If
                Common.getArticleLink(ArticleLinkTarget, articleLinkUrl, objArticle, ExternalUserInfo, PortalSettings, settingGalleryDetailTabID, additionalQueryString)
            Else
                ' The video player's module ID is looked up only when a default player tab was
                ' found, so the two stay paired.
                If settingVideoPlayerTabID <= 0 Then
                    Dim strTabID As String = objSettings.GetGlobalSettingLogical(PortalId, Common.GlobalSettingsKeys.VideoPlayerPageID)
                    If Not String.IsNullOrEmpty(strTabID) Then
                        settingVideoPlayerTabID = strTabID

                        Dim strModuleID As String = objSettings.GetGlobalSettingLogical(PortalId, Common.GlobalSettingsKeys.VideoPayerPageModuleID)
                        If Not String.IsNullOrEmpty(strModuleID) Then
                            settingVideoPlayerModuleID = strModuleID
                        End If
                    End If
                End If

                ' The URL and target strings are passed to Common.getArticleLink, and the links
                ' below use its results. It also receives the resolved detail page, the Universal
                ' module ID, the video player tab and module, and the current tab.
                Common.getArticleLink(ArticleLinkTarget, articleLinkUrl, objArticle, ExternalUserInfo, PortalSettings, ArticleDetailsLocation, additionalQueryString, UniversalModule.RalroRioModuleID, -1, settingVideoPlayerTabID, settingVideoPlayerModuleID, TabId)

            End If


            If Not e.Item.FindControl("hyplnk_ArticleList_Title") Is Nothing Then
                Dim hyplnk_ArticleList_Title As HyperLink = CType(e.Item.FindControl("hyplnk_ArticleList_Title"), HyperLink)
                If Not hyplnk_ArticleList_Title Is Nothing Then

                    hyplnk_ArticleList_Title.Text = objArticle.Title
                    hyplnk_ArticleList_Title.NavigateUrl = articleLinkUrl
                    hyplnk_ArticleList_Title.Target = ArticleLinkTarget
                    ' When a detail template was resolved, the link calls the page script
                    ' SetADTCookie with the template name on click. The same pattern repeats for
                    ' every article link in this method.
                    If ArticleDetailsTemplate <> "" Then
                        hyplnk_ArticleList_Title.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")

                    End If

                End If
            End If


            If Not e.Item.FindControl("pnl_CoverStory_Edit") Is Nothing Then
                Dim pnl_CoverStory_Edit As Panel = CType(e.Item.FindControl("pnl_CoverStory_Edit"), Panel)

                ' Drawing the edit icon needs the portal-level edit right plus one of three
                ' things: the user created the article, is a host, or currently owns it.
                If UserCanEdit Then
                    If objArticle.CreatedByUserID = UserId Or Common.UserIsHost(UserInfo) Or (objArticle.CurrentOwnerUserID = UserId) Then

                        Dim ObjModuleController As New DotNetNuke.Entities.Modules.ModuleController
                        Dim strDashboardName As String = ""
                        Dim oBusinessRalroRioModule As New RalroRio.DNN.Modules.Publishing.BLL.BusinessRalroRioModule
                        ' The article's dashboard is found by module definition name. If no such
                        ' module exists in the portal, the link falls back to this module's Edit
                        ' control on the active tab.
                        strDashboardName = oBusinessRalroRioModule.GetDashboardNameForArticle(objArticle, RalroRioModules)
                        Dim objModuleInfo As DotNetNuke.Entities.Modules.ModuleInfo = ObjModuleController.GetModuleByDefinition(ExternalPortalID, strDashboardName)
                        If Not objModuleInfo Is Nothing Then
                            EditArticleLink = DotNetNuke.Common.Globals.NavigateURL(objModuleInfo.TabID, "", "screen=ArticleContent&EditArticleID=" & objArticle.ArticleID.ToString)
                        Else
                            EditArticleLink = DotNetNuke.Common.Globals.NavigateURL(Me.PortalSettings.ActiveTab.TabID, "Edit", "mid=" & ModuleId.ToString)
                        End If

                        If EditArticleLink <> "" Then
                            Dim lnkEditArticle As New HyperLink
                            ' The "#dashboard" fragment is appended so the browser jumps to that
                            ' anchor on the edit page.
                            lnkEditArticle.NavigateUrl = EditArticleLink & "#dashboard"
                            lnkEditArticle.ImageUrl = Me.ResolveUrl(Common.PathToResources & "images/edit.gif")
                            pnl_CoverStory_Edit.Controls.Add(lnkEditArticle)
                        End If
                    End If
                End If
            End If

            If Not e.Item.FindControl("pnl_CoverStory_Title") Is Nothing Then
                Dim pnl_CoverStory_Title As Panel = CType(e.Item.FindControl("pnl_CoverStory_Title"), Panel)
                Dim hyplnk_ArticleList_Title As New HyperLink
                hyplnk_ArticleList_Title.Text = objArticle.Title
                hyplnk_ArticleList_Title.NavigateUrl = articleLinkUrl
                hyplnk_ArticleList_Title.Target = ArticleLinkTarget
                If ArticleDetailsTemplate <> "" Then
                    hyplnk_ArticleList_Title.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")
                End If
                pnl_CoverStory_Title.Controls.Add(hyplnk_ArticleList_Title)
            End If

            If Not e.Item.FindControl("litTwoColSeperator") Is Nothing Then
                ' Traced from 0: the first item sets 1, the second sets 2 and emits the row break,
                ' the third goes back to 1. So a row break follows every second item.
                If TwoColBaseSeperator <> 1 Then
                    TwoColBaseSeperator = 1
                ElseIf TwoColBaseSeperator = 1 Then
                    TwoColBaseSeperator = 2
                    Dim litTwoColSeperator As Literal = CType(e.Item.FindControl("litTwoColSeperator"), Literal)
                    litTwoColSeperator.Text = "</tr> <tr>"
                End If
            End If

            If Not e.Item.FindControl("litThreeColSeperator") Is Nothing Then
                ' Traced from 0: 1, then 2, then 3 with a row break, then back to 1 because 3 is
                ' above 2. So a row break follows every third item.
                If ThreeColBaseSeperator < 1 Or ThreeColBaseSeperator > 2 Then
                    ThreeColBaseSeperator = 1
                ElseIf ThreeColBaseSeperator >= 1 And ThreeColBaseSeperator < 2 Then
                    ThreeColBaseSeperator += 1
                ElseIf ThreeColBaseSeperator = 2 Then
                    ThreeColBaseSeperator += 1
                    Dim litThreeColSeperator As Literal = CType(e.Item.FindControl("litThreeColSeperator"), Literal)
                    litThreeColSeperator.Text = "</tr> <tr>"
                End If
            End If

            ' Same resize and crop rules as category images, applied to the article's ImageFile.
            ' The article title is used as the alt text.
            If Not e.Item.FindControl("imgTopImage") Is Nothing Then
                Dim imgTopImage As System.Web.UI.HtmlControls.HtmlImage = CType(e.Item.FindControl("imgTopImage"), Global.System.Web.UI.HtmlControls.HtmlImage)
                If Not objArticle.ImageFile Is Nothing Then
                    If objArticle.ImageFile.Length > 0 Then
                        imgTopImage.Visible = True
                        If settingResizeImages.ToLower() = "true" Then
                            If settingCropImages Then
                                imgTopImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "ImageFile") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            Else
                                imgTopImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageresize.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "ImageFile") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            End If

                        Else
                            imgTopImage.Src = DataBinder.Eval(e.Item.DataItem, "ImageFile")
                        End If
                        imgTopImage.Alt = objArticle.Title
                    Else
                        imgTopImage.Visible = False
                    End If
                Else
                    imgTopImage.Visible = False
                End If
            End If

            If Not e.Item.FindControl("hyplnk_ArticleList_Image") Is Nothing Then
                Dim hyplnk_ArticleList_Image As HyperLink = CType(e.Item.FindControl("hyplnk_ArticleList_Image"), HyperLink)
                If Not hyplnk_ArticleList_Image Is Nothing Then
                    hyplnk_ArticleList_Image.NavigateUrl = articleLinkUrl
                    hyplnk_ArticleList_Image.Target = ArticleLinkTarget

                    If ArticleDetailsTemplate <> "" Then
                        hyplnk_ArticleList_Image.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")

                    End If
                End If
            End If


            If Not e.Item.FindControl("hyplnk_ReadFullArticle") Is Nothing Then
                Dim hyplnk_ReadFullArticle As HyperLink = CType(e.Item.FindControl("hyplnk_ReadFullArticle"), HyperLink)
                If Not hyplnk_ReadFullArticle Is Nothing Then
                    ' Three cases: normal templates with the setting on get text, URL, target and
                    ' cookie. Slideshow templates get only the URL. Otherwise the link is hidden.
                    If settingReadFullArticleLink And Not IsSlideShowTemplate Then
                        hyplnk_ReadFullArticle.Text = settingReadFullArticleLinkText
                        hyplnk_ReadFullArticle.NavigateUrl = articleLinkUrl
                        hyplnk_ReadFullArticle.Target = ArticleLinkTarget
                        If ArticleDetailsTemplate <> "" Then
                            hyplnk_ReadFullArticle.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")

                        End If
                    ElseIf IsSlideShowTemplate Then
                        hyplnk_ReadFullArticle.NavigateUrl = articleLinkUrl
                    Else
                        hyplnk_ReadFullArticle.Visible = False
                    End If
                End If
            End If

            ' VB's And evaluates both sides. The raw anchor is written only when the literal
            ' exists and the read-more setting is on, and the cookie call is included only if a
            ' template was resolved.
            If Not e.Item.FindControl("litArticleReadMoreLink") Is Nothing And settingReadFullArticleLink Then
                Dim litArticleReadMoreLink As Literal = CType(e.Item.FindControl("litArticleReadMoreLink"), Literal)
                If Not litArticleReadMoreLink Is Nothing Then
                    If ArticleDetailsTemplate <> "" Then
                        litArticleReadMoreLink.Text = String.Format("<a target=""{0}"" onclick=""{3}""  href=""{1}"">{2}</a>", ArticleLinkTarget, articleLinkUrl, settingReadFullArticleLinkText, "SetADTCookie('" & ArticleDetailsTemplate & "')")
                    Else
                        litArticleReadMoreLink.Text = String.Format("<a target=""{0}""   href=""{1}"">{2}</a>", ArticleLinkTarget, articleLinkUrl, settingReadFullArticleLinkText)
                    End If

                End If
            End If


            If Not e.Item.FindControl("litDate") Is Nothing Then
                Dim litDate As Literal = CType(e.Item.FindControl("litDate"), Literal)
                litDate.Text = Common.GetLocalizedStringFromDate(objArticle.PublishDate, False, Me.Request)
            End If

            If Not e.Item.FindControl("litDateYear") Is Nothing Then
                Dim litDateYear As Literal = CType(e.Item.FindControl("litDateYear"), Literal)
                litDateYear.Text = Common.GetLocalizedStringFromDate(objArticle.PublishDate, False, Me.Request, "yyyy")
            End If

            ' The localized two-digit month loses its leading zero, so "05" becomes "5" while "10"
            ' and "12" are unchanged. The length check keeps a one-character result from being
            ' trimmed.
            If Not e.Item.FindControl("litDateMonth") Is Nothing Then
                Dim litDateMonth As Literal = CType(e.Item.FindControl("litDateMonth"), Literal)
                litDateMonth.Text = Common.GetLocalizedStringFromDate(objArticle.PublishDate, False, Me.Request, "MM")

                Dim strMonthConverted As String = litDateMonth.Text
                If strMonthConverted.Length > 1 Then
                    litDateMonth.Text = strMonthConverted.TrimStart("0"c)
                End If

            End If

            If Not e.Item.FindControl("litDateMonthText") Is Nothing Then
                Dim litDateMonthText As Literal = CType(e.Item.FindControl("litDateMonthText"), Literal)
                litDateMonthText.Text = Common.GetLocalizedStringFromDate(objArticle.PublishDate, False, Me.Request, "MMMM")
            End If

            ' Same leading-zero removal for the day: "07" becomes "7" and "21" stays as it is.
            If Not e.Item.FindControl("litDateDay") Is Nothing Then
                Dim litDateDay As Literal = CType(e.Item.FindControl("litDateDay"), Literal)
                litDateDay.Text = Common.GetLocalizedStringFromDate(objArticle.PublishDate, False, Me.Request, "dd")

                Dim strDateConverted As String = litDateDay.Text
                If strDateConverted.Length > 1 Then
                    litDateDay.Text = strDateConverted.TrimStart("0"c)
                End If
            End If


            If Not e.Item.FindControl("litDateDayText") Is Nothing Then
                Dim litDateDayText As Literal = CType(e.Item.FindControl("litDateDayText"), Literal)
                litDateDayText.Text = Common.GetLocalizedStringFromDate(objArticle.PublishDate, False, Me.Request, "dddd")
            End If

            If Not e.Item.FindControl("litPublishTime") Is Nothing Then
                Dim litPublishTime As Literal = CType(e.Item.FindControl("litPublishTime"), Literal)
                litPublishTime.Text = Common.GetLocalizedTimeStringFromDate(objArticle.PublishDate, Me.Request)
            End If

            If Not e.Item.FindControl("litTitleText") Is Nothing Then
                Dim litTitleText As Literal = CType(e.Item.FindControl("litTitleText"), Literal)
                litTitleText.Text = objArticle.Title
            End If

            ' The hyperlink is rendered to an HTML string with Common.RenderControl because a
            ' Literal holds text, not child controls.
            If Not e.Item.FindControl("litTitle") Is Nothing Then
                Dim litTitle As Literal = CType(e.Item.FindControl("litTitle"), Literal)
                Dim objHyperLink As New HyperLink
                objHyperLink.Text = objArticle.Title
                objHyperLink.NavigateUrl = articleLinkUrl
                objHyperLink.Target = ArticleLinkTarget
                If ArticleDetailsTemplate <> "" Then
                    objHyperLink.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")
                End If
                litTitle.Text = Common.RenderControl(objHyperLink)
            End If

            If Not e.Item.FindControl("litSubtitle") Is Nothing Then
                Dim litSubtitle As Literal = CType(e.Item.FindControl("litSubtitle"), Literal)
                litSubtitle.Text = objArticle.SubTitle
            End If

            ' The content type is read only when one of its three placeholders exists. A
            ' ContentTypeID of 0 or less leaves all three empty.
            If Not e.Item.FindControl("litContentType") Is Nothing Or Not e.Item.FindControl("litContentTypeText") Is Nothing Or Not e.Item.FindControl("litContentTypeIcon") Is Nothing Then
                Dim objController As New ControllerContentType
                Dim objContentType As New InfoContentType
                If objArticle.ContentTypeID > 0 Then

                    'Get the title if it exists
                    objContentType = objController.GetContentType(objArticle.ContentTypeID, ExternalPortalID)

                Else
                    objContentType = Nothing
                End If
                If objContentType IsNot Nothing Then
                    If Not e.Item.FindControl("litContentType") Is Nothing Then
                        Dim litContentType As Literal = CType(e.Item.FindControl("litContentType"), Literal)
                        Dim objHyperLink As New HyperLink
                        objHyperLink.Text = objContentType.Name
                        objHyperLink.NavigateUrl = Common.GetTemplateContentTypeLink(objContentType, ExternalPortalID, -1)
                        objHyperLink.Target = "_self"

                        litContentType.Text = Common.RenderControl(objHyperLink)
                    End If

                    If Not e.Item.FindControl("litContentTypeText") Is Nothing Then
                        Dim litContentTypeText As Literal = CType(e.Item.FindControl("litContentTypeText"), Literal)
                        litContentTypeText.Text = objContentType.Name
                    End If

                    If Not e.Item.FindControl("litContentTypeIcon") Is Nothing Then
                        Dim litContentTypeIcon As Literal = CType(e.Item.FindControl("litContentTypeIcon"), Literal)

                        Dim ResizeIcon As Boolean = False
                        ' Icon size defaults to 25 by 25. Short.TryParse writes 0 when a stored
                        ' width or height is not a number, so a bad setting yields a zero size in
                        ' the handler URL.
                        Boolean.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.DefaultIconResize), ResizeIcon)

                        Dim iconWidth As Short = 25
                        Dim iconHeight As Short = 25
                        Dim cropimages As Boolean = False

                        If ResizeIcon Then 'if resize icons are turned on - use these settings for all icons
                            Short.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.IconDefaultWidth), iconWidth)
                            Short.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.IconDefaultHeight), iconHeight)
                            Boolean.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.DefaultIconCrop), cropimages)
                        End If

                        Dim imgIcon As New System.Web.UI.HtmlControls.HtmlImage
                        imgIcon.Border = 0
                        imgIcon.Visible = False

                        If Not objContentType.IconFile Is Nothing Then
                            If objContentType.IconFile.Length > 0 Then
                                imgIcon.Visible = True
                                imgIcon.Alt = objContentType.Name

                                If ResizeIcon Then
                                    If cropimages Then
                                        imgIcon.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & objContentType.IconFile & "&amp;height=" & iconHeight.ToString & "&amp;width=" & iconWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                                    Else
                                        imgIcon.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageresize.ashx?image=" & objContentType.IconFile & "&amp;height=" & iconHeight.ToString & "&amp;width=" & iconWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                                    End If

                                Else
                                    imgIcon.Src = objContentType.IconFile
                                End If
                            Else
                                imgIcon.Visible = False
                            End If
                        Else
                            imgIcon.Visible = False
                        End If
                        If imgIcon.Visible Then
                            Dim objHyperLink As New HyperLink
                            objHyperLink.Text = Common.RenderControl(imgIcon)
                            objHyperLink.NavigateUrl = Common.GetTemplateContentTypeLink(objContentType, ExternalPortalID, -1)
                            objHyperLink.Target = "_self"
                            litContentTypeIcon.Text = Common.RenderControl(objHyperLink)
                        End If
                    End If
                End If
            End If


            ' Only featured articles fill the featured placeholders. The text comes from the
            ' portal's DefaultFeaturedText, and when that text is empty the text placeholders stay
            ' blank.
            If objArticle.Featured Then
                If Not e.Item.FindControl("litFeatured") Is Nothing Or Not e.Item.FindControl("litFeaturedText") Is Nothing Then
                    Dim strFeaturedText As String = ""
                    strFeaturedText = objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.DefaultFeaturedText).Trim
                    If Not e.Item.FindControl("litFeatured") Is Nothing Then
                        If Not String.IsNullOrEmpty(strFeaturedText) Then
                            Dim litFeatured As Literal = CType(e.Item.FindControl("litFeatured"), Literal)
                            Dim objHyperLink As New HyperLink
                            objHyperLink.Text = strFeaturedText
                            objHyperLink.NavigateUrl = "#"
                            objHyperLink.Target = "_self"

                            litFeatured.Text = strFeaturedText
                        End If
                    End If

                    If Not e.Item.FindControl("litFeaturedText") Is Nothing Then
                        'if there is only text and no icon display it
                        If Not String.IsNullOrEmpty(strFeaturedText) Then
                            Dim litFeaturedText As Literal = CType(e.Item.FindControl("litFeaturedText"), Literal)
                            litFeaturedText.Text = strFeaturedText
                        End If
                    End If
                End If

                ' The icon appears only when DefaultFeaturedIcon is set. It uses the same resize
                ' and crop settings as content-type icons, with the featured text as alt text.
                If Not e.Item.FindControl("litFeaturedIcon") Is Nothing Then
                    Dim FeaturedIconSrc As String = ""
                    Dim FeaturedTextTitle As String = ""

                    FeaturedIconSrc = objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.DefaultFeaturedIcon).Trim
                    If Not String.IsNullOrEmpty(FeaturedIconSrc) Then
                        FeaturedTextTitle = objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.DefaultFeaturedText).Trim

                        Dim ResizeIcon As Boolean = False
                        Boolean.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.DefaultIconResize), ResizeIcon)

                        Dim iconWidth As Short = 25
                        Dim iconHeight As Short = 25
                        Dim cropimages As Boolean = False

                        If ResizeIcon Then 'if resize icons are turned on - use these settings for all icons
                            Short.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.IconDefaultWidth), iconWidth)
                            Short.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.IconDefaultHeight), iconHeight)
                            Boolean.TryParse(objSettings.GetGlobalSettingLogical(ExternalPortalID, Common.GlobalSettingsKeys.DefaultIconCrop), cropimages)
                        End If

                        Dim imgIcon As New System.Web.UI.HtmlControls.HtmlImage
                        imgIcon.Border = 0
                        imgIcon.Visible = True
                        imgIcon.Alt = FeaturedTextTitle

                        If ResizeIcon Then
                            If cropimages Then
                                imgIcon.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & FeaturedIconSrc & "&amp;height=" & iconHeight.ToString & "&amp;width=" & iconWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            Else
                                imgIcon.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageresize.ashx?image=" & FeaturedIconSrc & "&amp;height=" & iconHeight.ToString & "&amp;width=" & iconWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            End If

                        Else
                            imgIcon.Src = FeaturedIconSrc
                        End If

                        If imgIcon.Visible Then

                            Dim objHyperLink As New HyperLink
                            objHyperLink.Text = Common.RenderControl(imgIcon)
                            objHyperLink.NavigateUrl = "#"
                            objHyperLink.Target = "_self"

                            Dim litFeaturedIcon As Literal = CType(e.Item.FindControl("litFeaturedIcon"), Literal)
                            litFeaturedIcon.Text = Common.RenderControl(imgIcon)
                        End If


                    End If

                End If
            End If

            ' When the article has an image, it is rendered inside a link to the article so the
            ' picture itself is clickable. Without an image the literal stays empty.
            If Not e.Item.FindControl("litImage") Is Nothing Then
                Dim litImage As Literal = CType(e.Item.FindControl("litImage"), Literal)
                Dim imgImage As New System.Web.UI.HtmlControls.HtmlImage
                imgImage.Border = 0
                If Not objArticle.ImageFile Is Nothing Then
                    If objArticle.ImageFile.Length > 0 Then
                        imgImage.Visible = True
                        imgImage.Alt = objArticle.Title

                        If settingResizeImages.ToLower() = "true" Then
                            If settingCropImages Then
                                imgImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageResizeAndCrop.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "ImageFile") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            Else
                                imgImage.Src = Me.ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/handlers/imageresize.ashx?image=" & DataBinder.Eval(e.Item.DataItem, "ImageFile") & "&amp;height=" & settingImageHeight.ToString & "&amp;width=" & settingImageWidth.ToString & "&amp;portalID=" & ExternalPortalID)
                            End If

                        Else
                            imgImage.Src = DataBinder.Eval(e.Item.DataItem, "ImageFile")
                        End If
                    Else
                        imgImage.Visible = False
                    End If
                Else
                    imgImage.Visible = False
                End If

                If imgImage.Visible Then
                    Dim objHyperLink As New HyperLink
                    objHyperLink.Text = Common.RenderControl(imgImage)
                    objHyperLink.NavigateUrl = articleLinkUrl
                    objHyperLink.Target = ArticleLinkTarget
                    If ArticleDetailsTemplate <> "" Then
                        objHyperLink.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")
                    End If
                    litImage.Text = Common.RenderControl(objHyperLink)
                End If

            End If
            ' Free-text authorship wins when CustomAuthorship is set. Otherwise authors come from
            ' oArticleAuthors, which is filled only when TemplateHasAuthors is on, and "By " is
            ' added only to a non-empty list.
            If Not e.Item.FindControl("litAuthorText") Is Nothing Then
                Dim litAuthorText As Literal = CType(e.Item.FindControl("litAuthorText"), Literal)
                If objArticle.CustomAuthorship Then
                    litAuthorText.Text = objArticle.Authorship
                Else
                    If oArticleAuthors.ContainsKey(objArticle.ArticleID) Then
                        Dim strAuthorList As String = Common.GetTemplateAuthorList(oArticleAuthors(objArticle.ArticleID), "AuthorName", ExternalPortalID, -1, False)
                        If strAuthorList.Length > 0 Then
                            litAuthorText.Text = "By " & strAuthorList
                        End If
                    End If
                End If
            End If

            ' Differs from litAuthorText only in omitting the trailing False argument to
            ' Common.GetTemplateAuthorList.
            If Not e.Item.FindControl("litAuthor") Is Nothing Then
                Dim litAuthor As Literal = CType(e.Item.FindControl("litAuthor"), Literal)
                If objArticle.CustomAuthorship Then
                    litAuthor.Text = objArticle.Authorship
                Else
                    If oArticleAuthors.ContainsKey(objArticle.ArticleID) Then
                        Dim strAuthorList As String = Common.GetTemplateAuthorList(oArticleAuthors(objArticle.ArticleID), "AuthorName", ExternalPortalID, -1)
                        If strAuthorList.Length > 0 Then
                            litAuthor.Text = "By " & strAuthorList
                        End If
                    End If
                End If
            End If


            ' Contributors come from oArticleContributors, which is filled only when
            ' TemplateHasContributors is on. The article's ContributorLabel goes between the fixed
            ' prefix and the names.
            If Not e.Item.FindControl("litContributorsText") Is Nothing Then
                Dim litContributorsText As Literal = CType(e.Item.FindControl("litContributorsText"), Literal)
                If oArticleContributors.ContainsKey(objArticle.ArticleID) Then
                    Dim strContributorList As String = Common.GetTemplateAuthorList(oArticleContributors(objArticle.ArticleID), "AuthorName", ExternalPortalID, -1, False)
                    If strContributorList.Length > 0 Then
                        litContributorsText.Text = "Contributors: " & objArticle.ContributorLabel & " " & strContributorList
                    End If
                End If
            End If

            If Not e.Item.FindControl("litContributors") Is Nothing Then
                Dim litContributors As Literal = CType(e.Item.FindControl("litContributors"), Literal)
                If oArticleContributors.ContainsKey(objArticle.ArticleID) Then
                    Dim strContributorList As String = Common.GetTemplateAuthorList(oArticleContributors(objArticle.ArticleID), "AuthorName", ExternalPortalID, -1)
                    If strContributorList.Length > 0 Then
                        litContributors.Text = "Contributors: " & objArticle.ContributorLabel & " " & strContributorList
                    End If
                End If
            End If

            ' litDescription and litSummary both show the article Description.
            If Not e.Item.FindControl("litDescription") Is Nothing Then
                Dim litDescription As Literal = CType(e.Item.FindControl("litDescription"), Literal)
                litDescription.Text = objArticle.Description
            End If

            If Not e.Item.FindControl("litSummary") Is Nothing Then
                Dim litSummary As Literal = CType(e.Item.FindControl("litSummary"), Literal)
                litSummary.Text = objArticle.Description
            End If

            ' Only Keyword-type categories of the article are listed, using the dictionary filled
            ' when TemplateHasCategories is on.
            If Not e.Item.FindControl("litArticleCategory") Is Nothing Then

                Dim litArticleCategory As Literal = CType(e.Item.FindControl("litArticleCategory"), Literal)
                If oArticleCategories.ContainsKey(objArticle.ArticleID) Then
                    litArticleCategory.Text = Common.GetTemplateCategoryList(oArticleCategories(objArticle.ArticleID), Common.CategoryTypes.Keyword, "CategoryName", False, ExternalPortalID, -1)
                End If

            End If

            ' Tag links point at settingTagLinkTabID.
            If Not e.Item.FindControl("litArticleTags") Is Nothing Then
                Dim litArticleTags As Literal = CType(e.Item.FindControl("litArticleTags"), Literal)
                If oArticleTags.ContainsKey(objArticle.ArticleID) Then
                    litArticleTags.Text = Common.GetTemplateTagsList(oArticleTags(objArticle.ArticleID), "TagName", True, settingTagLinkTabID, True)
                End If

            End If
            If Not e.Item.FindControl("litArticleIssues") Is Nothing Then
                Dim litArticleIssues As Literal = CType(e.Item.FindControl("litArticleIssues"), Literal)
                If oArticleIssues.ContainsKey(objArticle.ArticleID) Then
                    litArticleIssues.Text = Common.GetTemplateIssuesList(oArticleIssues(objArticle.ArticleID), "IssueName", False)
                End If

            End If
            ' Related-article links use the detail page resolved for the current item, not one
            ' resolved separately for each related article.
            If Not e.Item.FindControl("litArticleRelated") Is Nothing Then
                Dim litArticleRelated As Literal = CType(e.Item.FindControl("litArticleRelated"), Literal)
                If oRelatedArticles.ContainsKey(objArticle.ArticleID) Then
                    litArticleRelated.Text = Common.GetTemplateArticleList(oRelatedArticles(objArticle.ArticleID), "Title", True, ExternalUserInfo, PortalSettings, ArticleDetailsLocation)
                End If

            End If

            ' The numeric counters are assigned to Text through VB's implicit conversion to
            ' string.
            If Not e.Item.FindControl("litArticleComments") Is Nothing Then
                Dim litArticleComments As Literal = CType(e.Item.FindControl("litArticleComments"), Literal)
                litArticleComments.Text = objArticle.NumberOfComments
            End If

            If Not e.Item.FindControl("litArticleRecommendations") Is Nothing Then
                Dim litArticleRecommendations As Literal = CType(e.Item.FindControl("litArticleRecommendations"), Literal)
                litArticleRecommendations.Text = objArticle.NumberOfRecommendations
            End If

            If Not e.Item.FindControl("litArticleViews") Is Nothing Then
                Dim litArticleViews As Literal = CType(e.Item.FindControl("litArticleViews"), Literal)
                litArticleViews.Text = objArticle.NumberOfViews
            End If

            If Not e.Item.FindControl("litArticleExpiration") Is Nothing Then
                Dim litArticleExpiration As Literal = CType(e.Item.FindControl("litArticleExpiration"), Literal)
                litArticleExpiration.Text = Common.GetLocalizedStringFromDate(objArticle.ExpireDate, False, Me.Request)
            End If


            If Not e.Item.FindControl("litArticleRating") Is Nothing Then
                Dim litArticleRating As Literal = CType(e.Item.FindControl("litArticleRating"), Literal)
                litArticleRating.Text = objArticle.AverageRating
            End If

            If Not e.Item.FindControl("litArticleEmails") Is Nothing Then
                Dim litArticleEmails As Literal = CType(e.Item.FindControl("litArticleEmails"), Literal)
                litArticleEmails.Text = objArticle.NumberOfEmails
            End If

            ' Duration is written only for articles of the Universal module.
            If Not e.Item.FindControl("litVideoDuration") Is Nothing Then
                If objArticle.RalroRioModuleID = UniversalModule.RalroRioModuleID Then
                    Dim litVideoDuration As Literal = CType(e.Item.FindControl("litVideoDuration"), Literal)
                    litVideoDuration.Text = objArticle.Duration
                End If
            End If

            If Not e.Item.FindControl("litEventLocation") Is Nothing Then
                Dim litEventLocation As Literal = CType(e.Item.FindControl("litEventLocation"), Literal)

                If oEventLocations.ContainsKey(objArticle.ArticleID) Then
                    ' The event only allow one locations -- if it changes we will need to loop through the list property this should not happend because its a 1 to one relationship
                    ' Added the first item to handle this
                    Dim objLocBLL As New BusinessLocation
                    litEventLocation.Text = objLocBLL.GetLocationString(oEventLocations(objArticle.ArticleID).Item(0))
                End If

            End If

            ' Event fields are filled only when an event module exists with a positive ID and this
            ' article belongs to it.
            If EventModule.RalroRioModuleID > 0 And objArticle.RalroRioModuleID = EventModule.RalroRioModuleID Then

                If Not e.Item.FindControl("litEventBeginDate") Is Nothing Then
                    Dim litEventBeginDate As Literal = CType(e.Item.FindControl("litEventBeginDate"), Literal)
                    litEventBeginDate.Text = Common.GetLocalizedStringFromDate(objArticle.EventBeginDate, False, Me.Request)
                End If

                If Not e.Item.FindControl("litEventEndDate") Is Nothing Then
                    Dim litEventEndDate As Literal = CType(e.Item.FindControl("litEventEndDate"), Literal)
                    litEventEndDate.Text = Common.GetLocalizedStringFromDate(objArticle.EventEndDate, False, Me.Request)
                End If

                If Not e.Item.FindControl("litEventRegistrationDate") Is Nothing Then
                    Dim litEventRegistrationDate As Literal = CType(e.Item.FindControl("litEventRegistrationDate"), Literal)
                    ' Date.MinValue marks an unset registration date, so the placeholder stays
                    ' blank instead of showing the earliest possible date.
                    If objArticle.EventRegistrationDate > Date.MinValue Then
                        litEventRegistrationDate.Text = Common.GetLocalizedStringFromDate(objArticle.EventRegistrationDate, False, Me.Request)
                    End If
                End If

                If Not e.Item.FindControl("litEventRegistrationEndDate") Is Nothing Then
                    Dim litEventRegistrationEndDate As Literal = CType(e.Item.FindControl("litEventRegistrationEndDate"), Literal)
                    If objArticle.EventRegistrationEndDate > Date.MinValue Then
                        litEventRegistrationEndDate.Text = Common.GetLocalizedStringFromDate(objArticle.EventRegistrationEndDate, False, Me.Request)
                    End If
                End If

                If Not e.Item.FindControl("litEventBeginTime") Is Nothing Then
                    Dim litEventBeginTime As Literal = CType(e.Item.FindControl("litEventBeginTime"), Literal)
                    litEventBeginTime.Text = Common.GetLocalizedTimeStringFromDate(objArticle.EventBeginDate, Me.Request)
                End If

                If Not e.Item.FindControl("litEventEndTime") Is Nothing Then
                    Dim litEventEndTime As Literal = CType(e.Item.FindControl("litEventEndTime"), Literal)
                    litEventEndTime.Text = Common.GetLocalizedTimeStringFromDate(objArticle.EventEndDate, Me.Request)
                End If

                If Not e.Item.FindControl("litEventRegistrationTime") Is Nothing Then
                    Dim litEventRegistrationTime As Literal = CType(e.Item.FindControl("litEventRegistrationTime"), Literal)
                    If objArticle.EventRegistrationDate > Date.MinValue Then
                        litEventRegistrationTime.Text = Common.GetLocalizedTimeStringFromDate(objArticle.EventRegistrationDate, Me.Request)
                    End If
                End If

                If Not e.Item.FindControl("litEventRegistrationEndTime") Is Nothing Then
                    Dim litEventRegistrationEndTime As Literal = CType(e.Item.FindControl("litEventRegistrationEndTime"), Literal)
                    If objArticle.EventRegistrationEndDate > Date.MinValue Then
                        litEventRegistrationEndTime.Text = Common.GetLocalizedTimeStringFromDate(objArticle.EventRegistrationEndDate, Me.Request)
                    End If
                End If

                If Not e.Item.FindControl("litEventContactEmail") Is Nothing Then
                    Dim litEventContactEmail As Literal = CType(e.Item.FindControl("litEventContactEmail"), Literal)
                    litEventContactEmail.Text = objArticle.EventContactEmail
                End If

            End If

            ' Contact fields are filled only for articles of the contact module. Each value is
            ' trimmed before display.
            If ContactModule.RalroRioModuleID > 0 And objArticle.RalroRioModuleID = ContactModule.RalroRioModuleID Then

                If Not e.Item.FindControl("litContactWebsite") Is Nothing Then
                    Dim litContactWebsite As Literal = CType(e.Item.FindControl("litContactWebsite"), Literal)
                    litContactWebsite.Text = objArticle.ContactWebSite.Trim
                End If

                If Not e.Item.FindControl("litContactEmail") Is Nothing Then
                    Dim litContactEmail As Literal = CType(e.Item.FindControl("litContactEmail"), Literal)
                    litContactEmail.Text = objArticle.ContactEmail.Trim
                End If

                If Not e.Item.FindControl("litContactPhone") Is Nothing Then
                    Dim litContactPhone As Literal = CType(e.Item.FindControl("litContactPhone"), Literal)
                    litContactPhone.Text = objArticle.ContactPhone.Trim
                End If

                If Not e.Item.FindControl("litContactPhoneExtension") Is Nothing Then
                    Dim litContactPhoneExtension As Literal = CType(e.Item.FindControl("litContactPhoneExtension"), Literal)
                    litContactPhoneExtension.Text = objArticle.ContactPhoneExtension.Trim
                End If

                If Not e.Item.FindControl("litContactFax") Is Nothing Then
                    Dim litContactFax As Literal = CType(e.Item.FindControl("litContactFax"), Literal)
                    litContactFax.Text = objArticle.ContactFax.Trim
                End If

                If Not e.Item.FindControl("litContactFaceBookAccount") Is Nothing Then
                    Dim litContactFaceBookAccount As Literal = CType(e.Item.FindControl("litContactFaceBookAccount"), Literal)
                    litContactFaceBookAccount.Text = objArticle.ContactFaceBookAccount.Trim()
                End If

                If Not e.Item.FindControl("litContactTwitterAccount") Is Nothing Then
                    Dim litContactTwitterAccount As Literal = CType(e.Item.FindControl("litContactTwitterAccount"), Literal)
                    litContactTwitterAccount.Text = objArticle.ContactTwitterAccount.Trim()
                End If
                If Not e.Item.FindControl("litContactLinkedlnAccount") Is Nothing Then
                    Dim litContactLinkedlnAccount As Literal = CType(e.Item.FindControl("litContactLinkedlnAccount"), Literal)
                    litContactLinkedlnAccount.Text = objArticle.ContactLinkedlnAccount.Trim()
                End If

                If Not e.Item.FindControl("litContactTitle") Is Nothing Then
                    Dim litContactTitle As Literal = CType(e.Item.FindControl("litContactTitle"), Literal)
                    litContactTitle.Text = objArticle.ContactTitle.Trim()
                End If

                ' Contact articles keep the first name in Title and the last name in SubTitle. The
                ' full name joins them with a space.
                If Not e.Item.FindControl("litContactFirstNameText") Is Nothing Then
                    Dim litContactFirstNameText As Literal = CType(e.Item.FindControl("litContactFirstNameText"), Literal)
                    litContactFirstNameText.Text = objArticle.Title.Trim()
                End If

                If Not e.Item.FindControl("litContactLastNameText") Is Nothing Then
                    Dim litContactLastNameText As Literal = CType(e.Item.FindControl("litContactLastNameText"), Literal)
                    litContactLastNameText.Text = objArticle.SubTitle.Trim()
                End If

                If Not e.Item.FindControl("litContactFullNameText") Is Nothing Then
                    Dim litContactFullNameText As Literal = CType(e.Item.FindControl("litContactFullNameText"), Literal)
                    litContactFullNameText.Text = objArticle.Title.Trim & " " & objArticle.SubTitle.Trim()
                End If

                If Not e.Item.FindControl("litContactFirstName") Is Nothing Then
                    Dim litContactFirstName As Literal = CType(e.Item.FindControl("litContactFirstName"), Literal)
                    Dim objHyperLink As New HyperLink
                    objHyperLink.Text = objArticle.Title
                    objHyperLink.NavigateUrl = articleLinkUrl
                    objHyperLink.Target = ArticleLinkTarget
                    If ArticleDetailsTemplate <> "" Then
                        objHyperLink.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")
                    End If
                    litContactFirstName.Text = Common.RenderControl(objHyperLink)
                End If

                If Not e.Item.FindControl("litContactLastName") Is Nothing Then
                    Dim litContactLastName As Literal = CType(e.Item.FindControl("litContactLastName"), Literal)
                    Dim objHyperLink As New HyperLink
                    objHyperLink.Text = objArticle.SubTitle
                    objHyperLink.NavigateUrl = articleLinkUrl
                    objHyperLink.Target = ArticleLinkTarget
                    If ArticleDetailsTemplate <> "" Then
                        objHyperLink.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")
                    End If
                    litContactLastName.Text = Common.RenderControl(objHyperLink)
                End If

                If Not e.Item.FindControl("litContactFullName") Is Nothing Then
                    Dim litContactFullName As Literal = CType(e.Item.FindControl("litContactFullName"), Literal)
                    Dim objHyperLink As New HyperLink
                    objHyperLink.Text = objArticle.Title & " " & objArticle.SubTitle
                    objHyperLink.NavigateUrl = articleLinkUrl
                    objHyperLink.Target = ArticleLinkTarget
                    If ArticleDetailsTemplate <> "" Then
                        objHyperLink.Attributes.Add("onclick", "SetADTCookie('" & ArticleDetailsTemplate & "')")
                    End If
                    litContactFullName.Text = Common.RenderControl(objHyperLink)
                End If

                ' Region lists use the Region category type from the same category dictionary. The
                ' linked form passes False and the text form below passes True.
                If Not e.Item.FindControl("litContactRegion") Is Nothing Then
                    Dim litContactRegion As Literal = CType(e.Item.FindControl("litContactRegion"), Literal)

                    If oArticleCategories.ContainsKey(objArticle.ArticleID) Then
                        litContactRegion.Text = Common.GetTemplateRegionList(oArticleCategories(objArticle.ArticleID), Common.CategoryTypes.Region, "CategoryName", False, ExternalPortalID, TabId)
                    End If
                End If

                If Not e.Item.FindControl("litContactRegionText") Is Nothing Then
                    Dim litContactRegionText As Literal = CType(e.Item.FindControl("litContactRegionText"), Literal)

                    If oArticleCategories.ContainsKey(objArticle.ArticleID) Then
                        litContactRegionText.Text = Common.GetTemplateRegionList(oArticleCategories(objArticle.ArticleID), Common.CategoryTypes.Region, "CategoryName", True, ExternalPortalID, TabId)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region " Link Button Event Handlers "
    ' Moved from ArticleContent
    Protected Sub lnkb_ArticleList_Title_Command_Redirect(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        ' The command name carries the target URL. The one-argument Response.Redirect ends the
        ' current response.
        Dim strRedirectUrl As String
        strRedirectUrl = CStr(e.CommandName)
        If Not strRedirectUrl Is Nothing Then
            Response.Redirect(strRedirectUrl)
        End If
    End Sub

    ' Moved from ArticleContent
    Protected Sub lnkb_ArticleList_Title_Command_RedirectSitePage(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        ' The command name must be a tab ID. A non-numeric value makes CInt throw, and the empty
        ' Catch swallows it, so the page renders without redirecting.
        Dim intTabID As Integer
        Try
            intTabID = CInt(e.CommandName)
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(intTabID, "", ""))
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
