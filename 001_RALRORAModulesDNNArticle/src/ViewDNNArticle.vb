' Displays one article in detail inside a DotNetNuke module, then supplies the enums and token
' interfaces that the article listing and rendering code uses. On a first request, Page_Init
' stores or clears a return URL in session, emits a script tag and calls DisplayArticle.
' DisplayArticle resolves ItemID from the view-type setting and the query string, loads the
' article, applies the expiry rule, runs InitPage for permissions and a possible redirect, counts
' a click, renders through TokenProcessor and sets SEO fields and the title. Settings come from
' two places: Me.Settings for this module instance, and ViewSettings for the module that owns the
' article. The Permission field is filled only by InitPage, so the permission checks return False
' until it has run.
Imports Components.ModuleCode
Imports RALRORA.DNNArticle
Imports RALRORA.DNNArticle.Components
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Services.Localization

Public MustInherit Class ViewDNNArticle
  Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Private Members "
  ''' <summary>
  ''' Built in InitPage for the module that owns the article, then read by CanEdit, CanView and
  ''' CanApprove; while it is Nothing all three return False.
  ''' </summary>
  Private Permission As DNNArticlePermission
#End Region

#Region " Controls "
  Protected WithEvents ltscript As System.Web.UI.WebControls.Literal
  Protected WithEvents plContent As System.Web.UI.WebControls.PlaceHolder
#End Region

#Region " Event Handlers "

  ''' <summary>
  ''' Rendering happens during Init, so the article and its controls are in place before Load. Any
  ''' exception, including an InvalidCastException from a non-numeric ArticleID, goes to
  ''' ProcessModuleLoadException instead of failing the whole page.
  ''' </summary>
  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
    Try
      ' The return URL is only touched on the first request, so postbacks keep whatever value is
      ' already stored.
      If Not Page.IsPostBack Then
        'Save Referer if come from other
        If Request("ArticleID") IsNot Nothing Then
          ' The referrer is stored only when it comes from a different path. A reload of this same
          ' page, for example with a different query string, keeps the earlier link back to where
          ' the reader came from.
          If (Request IsNot Nothing) AndAlso (Request.UrlReferrer IsNot Nothing) AndAlso (Request.UrlReferrer.AbsolutePath IsNot Nothing) AndAlso (Request.Url.AbsolutePath <> Request.UrlReferrer.AbsolutePath) Then
            ReturnURL = Request.UrlReferrer.AbsoluteUri
          End If
        Else
          ' Without an ArticleID in the query string, the stored return URL is cleared for this
          ' module.
          ReturnURL = ""
        End If
      End If
      ' Emitted on every request, postbacks included; the path is resolved from the application
      ' root.
      Me.ltscript.Text = " <script type='text/javascript' src='" & ResolveUrl("~/desktopmodules/dnnarticle/virtualpaginate.js") & "'></script>"
      DisplayArticle()
    Catch exc As Exception
      'Module failed to load
      DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
    End Try
  End Sub

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' CSSPath is empty when no ArticleListCSSFile setting is set.
    pubModule.AddCSS(Me.Page, Me.ClientID, CSSPath, Me.ModuleId, Me.PortalId)
  End Sub

#End Region

#Region " Properties "

      ''' <summary>
      ''' Recomputed on every read, with no caching, and it can write to session as a side effect.
      ''' Example: ShowExistingByDefault with ExistingArticleID "42" gives 42 when there is no query
      ''' string. With ?ArticleID=7 it gives 7, and if SavePassinid is true it also stores 7 in
      ''' CurrentItemID. If nothing applies, the result is Null.NullInteger.
      ''' </summary>
      Public Overridable ReadOnly Property ItemID() As Integer
          Get
              Dim intArticleID As Integer
              Select Case ShowArticleType
                  Case ViewArticleType.ShowPassIn
                      If Request("ArticleID") IsNot Nothing Then
                          ' Saving the passed-in ID lets later requests without ArticleID keep
                          ' showing the same article, but only ShowPassIn falls back to it.
                          If Me.Settings("SavePassinid") IsNot Nothing AndAlso CBool(Me.Settings("SavePassinid")) Then
                              CurrentItemID = CInt(Request("ArticleID"))
                          End If
                          intArticleID = CInt(Request("ArticleID"))
                      ElseIf Me.Settings("SavePassinid") IsNot Nothing AndAlso CBool(Me.Settings("SavePassinid")) Then
                          ' CurrentItemID returns Null.NullInteger when nothing has been saved for
                          ' this portal, tab and module.
                          intArticleID = CurrentItemID
                      Else
                          intArticleID = Null.NullInteger
                      End If
                  ' ShowRecent ignores the query string and always uses the newest article found
                  ' by DefaultArticle.
                  Case ViewArticleType.ShowRecent
                      If DefaultArticle IsNot Nothing Then
                          intArticleID = DefaultArticle.ItemId
                      Else
                          intArticleID = Null.NullInteger
                      End If
                  Case ViewArticleType.ShowExisting
                      ' A missing setting converts to Nothing, which VB string comparison treats
                      ' as equal to "", so it counts as unset.
                      If CStr(Me.Settings("ExistingArticleID")) <> "" Then
                          intArticleID = CInt(Me.Settings("ExistingArticleID"))
                      Else
                          intArticleID = Null.NullInteger
                      End If
                  Case ViewArticleType.ShowExistingByDefault
                      If Request("ArticleID") IsNot Nothing Then
                          If Me.Settings("SavePassinid") IsNot Nothing AndAlso CBool(Me.Settings("SavePassinid")) Then
                              CurrentItemID = CInt(Request("ArticleID"))
                          End If
                          intArticleID = CInt(Request("ArticleID"))
                      ElseIf CStr(Me.Settings("ExistingArticleID")) <> "" Then
                          intArticleID = CInt(Me.Settings("ExistingArticleID"))
                      Else
                          intArticleID = Null.NullInteger
                      End If
                  Case ViewArticleType.showRecentByDefault
                      If Request("ArticleID") IsNot Nothing Then
                          If Me.Settings("SavePassinid") IsNot Nothing AndAlso CBool(Me.Settings("SavePassinid")) Then
                              CurrentItemID = CInt(Request("ArticleID"))
                          End If
                          intArticleID = CInt(Request("ArticleID"))
                      ElseIf DefaultArticle IsNot Nothing Then
                          intArticleID = DefaultArticle.ItemId
                      Else
                          intArticleID = Null.NullInteger
                      End If
              End Select
              Return intArticleID
          End Get
      End Property

      ''' <summary>
      ''' The session key joins portal, tab and module IDs, for example "0_55_370_CurrentID", so
      ''' each module instance on each page remembers its own article.
      ''' </summary>
      Protected Property CurrentItemID() As Integer
          Get
              If Session(PortalId.ToString & "_" & TabId.ToString & "_" & ModuleId.ToString & "_CurrentID") IsNot Nothing Then
                  Return CInt(Session(PortalId.ToString & "_" & TabId.ToString & "_" & ModuleId.ToString & "_CurrentID"))
              Else
                  Return Null.NullInteger
              End If
          End Get
          Set(ByVal value As Integer)
              Session(PortalId.ToString & "_" & TabId.ToString & "_" & ModuleId.ToString & "_CurrentID") = value
          End Set
      End Property

      ''' <summary>
      ''' True whenever ArticleID is present in the query string, whatever its value.
      ''' </summary>
      Private ReadOnly Property ShowBack() As Boolean
          Get
              If Request("ArticleID") IsNot Nothing Then
                  Return True
              Else
                  Return False
              End If
          End Get
      End Property

      Private ReadOnly Property ShowArticleType() As ViewArticleType
          Get
              If Me.Settings("ViewArticleType") IsNot Nothing Then
                  ' The setting is stored as integer text and cast to the enum; without it the
                  ' mode is ShowPassIn.
                  Return CType(CInt(Me.Settings("ViewArticleType")), ViewArticleType)
              Else
                  Return ViewArticleType.ShowPassIn
              End If
          End Get
      End Property

      Private ReadOnly Property CSSPath() As String
          Get
              Dim strCSS As String = ""
              If Me.Settings("ArticleListCSSFile") IsNot Nothing AndAlso CStr(Me.Settings("ArticleListCSSFile")) <> "" Then
                  ' The file name from settings is resolved under the module's TemplateCSS folder.
                  strCSS = ResolveUrl("~/desktopmodules/dnnarticle/TemplateCSS/" & CStr(Me.Settings("ArticleListCSSFile")))
              End If
              Return strCSS
          End Get
      End Property

''' <summary>
''' Holds the result of DefaultArticle for this control instance. When no article is found it stays
''' Nothing, so the query runs again on the next read.
''' </summary>
Private _defaultarticle As DNNArticleInfo = Nothing
Private ReadOnly Property DefaultArticle() As DNNArticleInfo
  Get
    If _defaultarticle Is Nothing Then
      Dim objDNNArticlectrl As New DNNArticleController
      Dim lstarticle As List(Of DNNArticleInfo) = Nothing
      Dim strModuleID As String = ""
      Dim strCategoryList As String = ""

      ' With a single source module, the query is scoped to SelectedModule and its category; if no
      ' module is chosen, an empty module string is passed. With MultiModules, the SelectedModules
      ' string is passed unchanged and no category filter is applied.
      If Not MultiModules Then
        If Not DotNetNuke.Common.Utilities.Null.IsNull(SelectedModule) Then
          strModuleID = SelectedModule.ToString
          strCategoryList = SelectedCategory
        Else
          strModuleID = ""
        End If
      Else
        strModuleID = SelectedModules
        strCategoryList = ""
      End If

      ' Asks for up to 10 active, approved articles ordered by Publishdate descending, for the
      ' current user. Only the first one is kept, so the result is the most recently published
      ' article.
      lstarticle = objDNNArticlectrl.GetTopArticlesBySQL(SelectedPortalID, strModuleID, strCategoryList, "Publishdate desc", 10, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, UserId, True, -1, Null.NullDate, Null.NullDate)

      If Not lstarticle Is Nothing AndAlso lstarticle.Count > 0 Then
        _defaultarticle = lstarticle(0)
      Else
        _defaultarticle = Nothing
      End If
    End If
    Return Me._defaultarticle
  End Get
End Property


      ''' <summary>
      ''' Keyed only by module ID, so the same module shown on several tabs shares one stored return
      ''' URL per session.
      ''' </summary>
      Public Property ReturnURL() As String
          Get
              If Session(ModuleId.ToString & "ReturnURL") IsNot Nothing Then
                  Return CStr(Session(ModuleId.ToString & "ReturnURL"))
              Else
                  Return ""
              End If
          End Get
          Set(ByVal value As String)
              Session(ModuleId.ToString & "ReturnURL") = value
          End Set
      End Property

      ''' <summary>
      ''' Only read in this class; returns Null.NullInteger when the session entry is absent.
      ''' </summary>
      Public ReadOnly Property ReturnTab() As Integer
          Get
              If Session("DNNArticleReturnTab") IsNot Nothing Then
                  Return CInt(Session("DNNArticleReturnTab"))
              Else
                  Return Null.NullInteger
              End If
          End Get
      End Property

      ''' <summary>
      ''' Returns Nothing when no query string collection has been stored in session.
      ''' </summary>
      Public ReadOnly Property ReturnKeys() As Specialized.NameValueCollection
          Get
              If Session("DNNArticleReturnQueryString") IsNot Nothing Then
                  Return DirectCast(Session("DNNArticleReturnQueryString"), Specialized.NameValueCollection)
              Else
                  Return Nothing
              End If
          End Get
      End Property

      ''' <summary>
      ''' Each read looks up the owning module of the current ItemID through the controller, so
      ''' every use repeats that call and re-evaluates ItemID along with its session side effects.
      ''' </summary>
      Public ReadOnly Property MyModuleID() As Integer
          Get
              Dim objctl As New DNNArticleController
              Return objctl.GetDNNArticleModuleIDByItemID(ItemID)
          End Get
      End Property

      Public ReadOnly Property RefTab() As Integer
          Get
              Dim intTabID As Integer = Me.TabId
              ' A non-numeric reftab is ignored and the current tab is used instead.
              If Request("reftab") IsNot Nothing Then
                  If IsNumeric(Request("reftab")) Then
                      intTabID = CInt(Request("reftab"))
                  End If
              End If
              Return intTabID
          End Get
      End Property

      Private ReadOnly Property SelectedPortalID() As Integer
          Get
              ' A missing or empty setting falls back to the current portal.
              If Me.Settings("SelectedPortal") IsNot Nothing AndAlso CStr(Me.Settings("SelectedPortal")) <> "" Then
                  Return CInt(Me.Settings("SelectedPortal"))
              Else
                  Return Me.PortalId
              End If
          End Get
      End Property

      Public ReadOnly Property SelectedModule() As Integer
          Get
              ' Null.NullInteger means no module was chosen; DefaultArticle checks for it with
              ' Null.IsNull.
              Dim intModuleid As Integer = Null.NullInteger
              If Me.Settings("SelectedModule") IsNot Nothing AndAlso CStr(Me.Settings("SelectedModule")) <> "" Then
                  intModuleid = CInt(Me.Settings("SelectedModule"))
              End If
              Return intModuleid
          End Get
      End Property

      Private ReadOnly Property MultiModules() As Boolean
          Get
              If Me.Settings("MultiModules") IsNot Nothing AndAlso CStr(Me.Settings("MultiModules")) <> "" Then
                  Return CBool(Me.Settings("MultiModules"))
              Else
                  Return False
              End If
          End Get
      End Property

      Private ReadOnly Property SelectedModules() As String
          Get
              If Me.Settings("SelectedModules") IsNot Nothing AndAlso CStr(Me.Settings("SelectedModules")) <> "" Then
                  Return CStr(Me.Settings("SelectedModules"))
              Else
                  Return ""
              End If
          End Get
      End Property

      Public ReadOnly Property SelectedCategory() As String
          Get 
              ' May return Nothing when the setting is absent.
              Return CStr(Me.Settings("SelectedCategory"))
          End Get
      End Property

      Public ReadOnly Property ShowArticleTitle() As Boolean
          Get 
              If Me.Settings("ShowArticleTitle") IsNot Nothing Then
                  Return CBool(Me.Settings("ShowArticleTitle"))
              Else
                  Return False
              End If
          End Get
      End Property

      Public ReadOnly Property ShowExpiredArticle() As Boolean

          Get
              ' Defaults to True, so expired articles are shown unless the setting turns this off.
              If Me.Settings("AllowShowExpiredArticle") IsNot Nothing Then
                  Return CBool(Me.Settings("AllowShowExpiredArticle"))
              Else
                  Return True
              End If
          End Get
      End Property

  ''' <summary>
  ''' Loads the article again and builds Permission for its owning module; this must happen before
  ''' CanView is read. A missing article hides the module. A viewer without view rights, when
  ''' checking is on, is redirected to the configured page or to the login control.
  ''' </summary>
  Private Sub InitPage()
      Dim objctrl As New DNNArticleController
      Dim objDefaultArticle As DNNArticleInfo = objctrl.GetDNNArticle(MyModuleID, ItemID)
      Permission = DNNArticlePermissionController.CreateDNNArticlePermission(MyModuleID)
      If objDefaultArticle Is Nothing Then

          pubModule.HideMe(Me)
      Else
          If (Not CanView) And CheckPermission Then
              ' A RedirectPage that is empty or converts to Null.NullInteger counts as unset, and
              ' the login redirect is used instead.
              If CStr(Me.Settings("RedirectPage")) <> "" AndAlso Not Null.IsNull(CInt(Me.Settings("RedirectPage"))) Then
                  Response.Redirect(NavigateURL(CInt(Me.Settings("RedirectPage"))), True)
              Else
                  ' The URL-encoded raw URL is passed as returnurl, so after logging in the reader
                  ' comes back to this article.
                  Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(Me.PortalSettings.ActiveTab.TabID, "Login", New String() {"returnurl=" + System.Web.HttpUtility.UrlEncode(System.Web.HttpContext.Current.Request.RawUrl)}))
              End If
          End If
      End If

  End Sub

      ''' <summary>
      ''' An expired article, when expired ones are not allowed, is only hidden and never counted.
      ''' Otherwise InitPage runs before IncreaseClicks, so a redirected viewer is never counted.
      ''' Rendering and SEO follow.
      ''' </summary>
      Public Sub DisplayArticle()
          Dim objctrl As New DNNArticleController
          Dim objDefaultArticle As DNNArticleInfo = objctrl.GetDNNArticle(MyModuleID, ItemID)
          If objDefaultArticle IsNot Nothing Then
              ' An unset ExpireDate (a null date) never counts as expired.
              If (Not ShowExpiredArticle) AndAlso (Not DotNetNuke.Common.Utilities.Null.IsNull(objDefaultArticle.ExpireDate)) AndAlso (objDefaultArticle.ExpireDate < Now) Then

                  If Me.IsHideMe Then
                      pubModule.HideMe(Me)
                  End If
              Else
                  ' The article-missing branch in InitPage cannot apply here because the article
                  ' was already found, so only the permission check matters.
                  InitPage()

                  IncreaseClicks(objDefaultArticle, objctrl)

                  ProcessTokens(objDefaultArticle)
                  SetSEOPage(objDefaultArticle)

                  If ShowArticleTitle Then
                      Dim strtitle As String = objDefaultArticle.Title
                      ' A title of 60 characters becomes its first 50 characters plus "...", which
                      ' makes 53 characters.
                      If strtitle.Length > 50 Then
                          strtitle = strtitle.Substring(0, 50) & "..."
                      End If
                      Me.ModuleConfiguration.ModuleTitle = strtitle
                      ' Only breadcrumb entries for the current tab are renamed, so the trail
                      ' shows the article title.
                      For Each mytab As DotNetNuke.Entities.Tabs.TabInfo In Me.PortalSettings.ActiveTab.BreadCrumbs
                          If mytab.TabID = Me.TabId Then
                              mytab.Title = strtitle
                              mytab.TabName = strtitle
                          End If
                      Next
                  End If
              End If
          Else
              If Me.IsHideMe Then
                  pubModule.HideMe(Me)
              End If
          End If
      End Sub

      ''' <summary>
      ''' Rendering goes through TokenProcessor with this control as the host; subclasses can
      ''' override it to render differently.
      ''' </summary>
      Public Overridable Sub ProcessTokens(ByVal objinfo As DNNArticleInfo)
          Dim ct As New TokenProcessor
          ct.ProcessDetailTokens(objinfo, Me)
      End Sub


      ''' <summary>
      ''' Always True here, so a missing or expired article hides the module; subclasses can
      ''' override this to keep it visible.
      ''' </summary>
      Public Overridable Function IsHideMe() As Boolean
          Dim blnHideme As Boolean = True
          Return blnHideme
      End Function


      ''' <summary>
      ''' A negative count is reset to 0 first, so -3 becomes 0 and then 1 once saved. The session
      ''' flag is keyed by item and owning module, so each session counts an article at most once,
      ''' and the whole article record is written back.
      ''' </summary>
      Private Sub IncreaseClicks(ByVal objinfo As DNNArticleInfo, ByVal ctl As DNNArticleController)
          If objinfo.Clicks < 0 Then objinfo.Clicks = 0
          If Session("DNNArticle_Clicks" & ItemID.ToString & "_" & MyModuleID.ToString) Is Nothing Then
              objinfo.Clicks += 1
              ctl.UpdateDNNArticle(objinfo)
              Session("DNNArticle_Clicks" & ItemID.ToString & "_" & MyModuleID.ToString) = True
          End If
      End Sub

      ''' <summary>
      ''' Visibility follows this module's DisableComment, while the enable, multi-comment and
      ''' auto-approve options follow the owning module's ViewSettings. Editing is allowed in page
      ''' edit mode or with approve or edit permission, which read Permission, so call this only
      ''' after InitPage.
      ''' </summary>
      Public Sub SetComment(ByVal mycomment As ctlComment)
          mycomment.Visible = Not DisableComment
          mycomment.EnableComment = AllowComment
          mycomment.ModuleID = MyModuleID
          mycomment.TabID = Me.TabId
          mycomment.ItemID = ItemID
          mycomment.UserID = Me.UserId
          mycomment.User = Me.UserInfo
          mycomment.AllowMultiComment = AllowMultiComment
          mycomment.IsEditable = IsEditable Or CanApprove Or CanEdit()
          mycomment.IsAutoApprove = IsAutoApproveComment
          mycomment.PortalID = Me.PortalId
          mycomment.Settings = ViewSettings
      End Sub

      ''' <summary>
      ''' The properties are set before RefreshRating so the refresh sees the current module, user
      ''' and item.
      ''' </summary>
      Public Sub SetRating(ByVal myRating As ctlRating)
          myRating.Visible = Not DisableRating
          myRating.EnableRating = AllowRating
          myRating.ModuleID = MyModuleID
          myRating.UserID = UserId
          myRating.ItemID = ItemID
          myRating.AllowMultiRating = AllowMultiRating
          myRating.CommentRoles = CommentRoles
          myRating.RefreshRating()
      End Sub

      ''' <summary>
      ''' Runs only when this module has not disabled SEO and the owning module's SEOFriendly
      ''' setting is on. Both are evaluated because And does not short-circuit.
      ''' </summary>
      Private Sub SetSEOPage(ByVal objinfo As DNNArticleInfo)
          If (Not DisableSEO) And SEOFriendly Then
              Dim objpage As DotNetNuke.Framework.CDefault = pubModule.GetDefault(Me)
              If objpage IsNot Nothing Then
                  ' The page title falls back to the article title; an empty description or tag
                  ' list leaves the page's existing value unchanged.
                  If objinfo.SEOTitle <> "" Then
                      objpage.Title = objinfo.SEOTitle
                  Else
                      objpage.Title = objinfo.Title
                  End If
                  If objinfo.SEODescription <> "" Then
                      objpage.Description = objinfo.SEODescription
                  End If
                  If objinfo.SEOTags <> "" Then
                      objpage.KeyWords = objinfo.SEOTags
                  End If
              End If
          End If
      End Sub

#End Region

#Region " Properties from Setting "

      ''' <summary>
      ''' CBool accepts "true", "false" or numeric text; any other value throws.
      ''' </summary>
      Public ReadOnly Property printmode() As Boolean
          Get
              If Request("dnnprintmode") IsNot Nothing Then
                  Return CBool(Request("dnnprintmode"))
              Else
                  Return False
              End If
          End Get
      End Property


      ''' <summary>
      ''' This setting and the ones below read ViewSettings, so an article shown from another module
      ''' follows that module's options; most of them default to True when unset.
      ''' </summary>
      Public ReadOnly Property AllowRating() As Boolean
          Get
              If ViewSettings("AllowRating") IsNot Nothing Then
                  Return CBool(ViewSettings("AllowRating"))
              Else
                  Return True
              End If
          End Get
      End Property

      Public ReadOnly Property EnablePrint() As Boolean
          Get
              If ViewSettings("EnablePrint") IsNot Nothing Then
                  Return CBool(ViewSettings("EnablePrint"))
              Else
                  Return True
              End If
          End Get
      End Property

      Public ReadOnly Property AllowComment() As Boolean
          Get
              If ViewSettings("AllowComment") IsNot Nothing Then
                  Return CBool(ViewSettings("AllowComment"))
              Else
                  Return True
              End If
          End Get
      End Property

      Public ReadOnly Property AllowMultiRating() As Boolean
          Get
              If ViewSettings("AllowMultiRating") IsNot Nothing Then
                  Return CBool(ViewSettings("AllowMultiRating"))
              Else
                  Return True
              End If
          End Get
      End Property

      Public ReadOnly Property AllowMultiComment() As Boolean
          Get
              If ViewSettings("AllowMultiComment") IsNot Nothing Then
                  Return CBool(ViewSettings("AllowMultiComment"))
              Else
                  Return True
              End If
          End Get
      End Property

      Public ReadOnly Property CommentRoles() As String
          Get
              If ViewSettings("CommentRoles") IsNot Nothing AndAlso CStr(ViewSettings("CommentRoles")) <> "" Then
                  Return CStr(ViewSettings("CommentRoles"))
              Else
                  Return ""
              End If
          End Get
      End Property

      ''' <summary>
      ''' If UseMainModuleTemplate is missing or true, the template settings of the owning module
      ''' are used; if it is false, this module's own settings are used. The result is then
      ''' converted from the old detail format and processed again on every read. The fallback is
      ''' the shared resource "DefaultDisplayTemplate".
      ''' </summary>
      Public ReadOnly Property DisplayTemplate() As String
          Get
              Dim strTemplate As String
              If Me.Settings("UseMainModuleTemplate") IsNot Nothing Then
                  If CBool(Me.Settings("UseMainModuleTemplate")) Then
                      strTemplate = TokenProcessor.ConvertOldDetailTemplate(pubModule.GetTemplate(ViewSettings, "ViewTemplateTypeSetting", "ViewTemplateFileSetting", "ViewTemplate", Localization.GetString("DefaultDisplayTemplate", pubModule.GetSharedResourceFile), Me.ModulePath & "Templates/", Me.Server))
                  Else
                      strTemplate = TokenProcessor.ConvertOldDetailTemplate(pubModule.GetTemplate(Me.Settings, "ViewTemplateTypeSetting", "ViewTemplateFileSetting", "ViewTemplate", Localization.GetString("DefaultDisplayTemplate", pubModule.GetSharedResourceFile), Me.ModulePath & "Templates/", Me.Server))
                  End If
              Else
                  strTemplate = TokenProcessor.ConvertOldDetailTemplate(pubModule.GetTemplate(ViewSettings, "ViewTemplateTypeSetting", "ViewTemplateFileSetting", "ViewTemplate", Localization.GetString("DefaultDisplayTemplate", pubModule.GetSharedResourceFile), Me.ModulePath & "Templates/", Me.Server))
              End If
              strTemplate = pubModule.ProcessTemplate(strTemplate)

              Return strTemplate
          End Get
      End Property

      Public ReadOnly Property IsAutoApproveComment() As Boolean
          Get
              ' A missing setting counts as null, so comments are not auto-approved by default.
              If Not Null.IsNull(ViewSettings("AutoApproveComment")) Then
                  Return CBool(ViewSettings("AutoApproveComment"))
              Else
                  Return False
              End If
          End Get
      End Property

      Public ReadOnly Property PaginationTemplate() As String
          Get
              ' A configured path is mapped to a file on the server and read. Otherwise the
              ' localized PaginationTemplate resource is used.
              If CStr(ViewSettings("PaginationTemplate")) <> "" Then
                  Return pubModule.ReadFromTextFile(Server.MapPath(CStr(ViewSettings("PaginationTemplate"))))
              Else
                  Return Localization.GetString("PaginationTemplate", LocalResourceFile)
              End If
          End Get
      End Property


      Public ReadOnly Property SEOFriendly() As Boolean
          Get
              If Not Null.IsNull(ViewSettings("SEOFriendly")) Then
                  Return CBool(ViewSettings("SEOFriendly"))
              Else
                  Return True
              End If
          End Get
      End Property

      ''' <summary>
      ''' When this module owns the article, its own settings are returned. Otherwise the owning
      ''' module's settings are fetched through ModuleController on every read.
      ''' </summary>
      Public ReadOnly Property ViewSettings() As Hashtable
          Get
              If ModuleId = MyModuleID Then
                  Return Me.Settings
              Else
                  Dim objModules As New DotNetNuke.Entities.Modules.ModuleController
                  Return objModules.GetModuleSettings(MyModuleID)
              End If
          End Get
      End Property

      Private ReadOnly Property DisableSEO() As Boolean
          Get
              ' This and the other Disable settings read this module's own Settings, so a display
              ' module can switch features off whatever the owning module allows.
              If Me.Settings("DisableSEO") IsNot Nothing Then
                  Return CBool(Me.Settings("DisableSEO"))
              Else
                  Return False
              End If
          End Get
      End Property

      Private ReadOnly Property DisableRating() As Boolean
          Get
              If Me.Settings("DisableRating") IsNot Nothing Then
                  Return CBool(Me.Settings("DisableRating"))
              Else
                  Return False
              End If
          End Get
      End Property

      Private ReadOnly Property DisableComment() As Boolean
          Get
              If Me.Settings("DisableComment") IsNot Nothing Then
                  Return CBool(Me.Settings("DisableComment"))
              Else
                  Return False
              End If
          End Get
      End Property

      ''' <summary>
      ''' Returns False before InitPage has set Permission; otherwise checks edit rights on the
      ''' current ItemID.
      ''' </summary>
      Public Function CanEdit() As Boolean
          If Permission Is Nothing Then
              Return False
          Else
              Return Permission.CanEdit(ItemID)
          End If
      End Function

      ''' <summary>
      ''' Read by InitPage right after Permission is built, which decides the redirect.
      ''' </summary>
      Public ReadOnly Property CanView() As Boolean
          Get
              If Permission Is Nothing Then
                  Return False
              Else
                  Return Permission.CanView(ItemID)
              End If
          End Get
      End Property

      Public ReadOnly Property CanApprove() As Boolean
          Get
              If Permission Is Nothing Then
                  Return False
              Else
                  Return Permission.CanApprove(ItemID)
              End If
          End Get
      End Property

      Public ReadOnly Property CheckPermission() As Boolean
          Get

              Dim fCheckPermission As Boolean = True
              ' Defaults to True; an empty setting is treated like a missing one.
              If Me.Settings("CheckPermission") IsNot Nothing AndAlso CStr(Me.Settings("CheckPermission")) <> "" Then
                  fCheckPermission = CBool(Me.Settings("CheckPermission"))
              End If
              Return fCheckPermission

          End Get
      End Property

#End Region
  End Class

  ''' <summary>
  ''' Function signature that takes an article, an item control and a template, and returns a
  ''' string.
  ''' </summary>
  Public Delegate Function PreProcessToken(ByVal obj As DNNArticleInfo, ByVal itemcontrol As Web.UI.Control, ByVal template As String) As String

  ''' <summary>
  ''' Approval filter passed to GetTopArticlesBySQL; DefaultArticle asks for ApprovedOnly.
  ''' </summary>
  Public Enum ApprovedDisplayType
      All
      ApprovedOnly
      NotApprovedOnly
  End Enum

  ''' <summary>
  ''' Featured filter passed to GetTopArticlesBySQL; DefaultArticle passes All.
  ''' </summary>
  Public Enum FeaturedDisplayType
      All
      FeatruedOnly
      NotFeaturedOnly
  End Enum

  ''' <summary>
  ''' Publish-state filter passed to GetTopArticlesBySQL; DefaultArticle asks for ActivedOnly.
  ''' </summary>
  Public Enum DisplayType
      All
      ActivedOnly
      ExpiredOnly
      NoPublishedYet
      NoExpired
  End Enum

  ''' <summary>
  ''' Contract for a token handler that takes an article, a template and a home directory and
  ''' returns text.
  ''' </summary>
  Public Interface IStringToken
      Function ProcessToken(ByVal obj As DNNArticleInfo, ByVal Template As String, ByVal HomeDirectory As String) As String
  End Interface

  ''' <summary>
  ''' Contract for a token handler that builds a web control from an article, settings, the hosting
  ''' module, a tab ID and a parameter string.
  ''' </summary>
  Public Interface IControlToken
      Function ProcessToken(ByVal objDNNArticle As DNNArticleInfo, ByVal Settings As Hashtable, ByVal HomeDirectory As String, ByVal ctlModule As DotNetNuke.Entities.Modules.PortalModuleBase, ByVal TabID As Integer, ByVal para As String) As System.Web.UI.Control
  End Interface

  ''' <summary>
  ''' Contract for a token handler that turns a comment and a comment template into text for the
  ''' given portal settings and tab.
  ''' </summary>
  Public Interface ICommentToken
      Function ProcessToken(ByVal DNNArticleCommentInfo As DNNArticleCommentInfo, ByVal CommentTemplate As String, ByVal portalSettings As PortalSettings, ByVal tabid As Integer) As String
  End Interface
