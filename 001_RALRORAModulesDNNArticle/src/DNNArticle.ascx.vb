' Builds a module view with a category dropdown above an article list, plus role-dependent buttons
' that redirect to the module's management and personal views. Each request wires MyArticleList to
' a fresh data source and the module context before anything else uses it. Categories are bound
' and visibility is decided only on first load. The selected category lives in
' MyArticleList.CurCatalog and is mirrored by cboCategory's selection through the CurCatalog
' property. The dropdown, a query-string parameter and inter-module messages can all change it,
' and each change ends with InitPage.
Imports System.Linq
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Exceptions.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports DotNetNuke.UI
Imports System.Text

Partial Public Class DNNArticle
    Inherits Entities.Modules.PortalModuleBase
    Implements IActionable
    Implements Communications.IModuleListener

#Region "Event Handlers"
    ''' <summary>
    ''' With Navtype 2, a category change becomes a redirect carrying smid and ArticleCategory, so
    ''' the next GET's Page_Load applies it. Any other Navtype re-pages the list in place during
    ''' this postback.
    ''' </summary>
    Protected Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCategory.SelectedIndexChanged
        If Navtype = 2 Then
            ' "-1" is the value of the optional all-articles entry, whose ItemID is
            ' Null.NullInteger. Choosing it redirects to the bare tab URL with no category
            ' parameter.
            If cboCategory.SelectedValue <> "-1" Then
                Response.Redirect(NavigateUrl(TabId, "", New String(1) {"smid=" + ModuleId.ToString, "ArticleCategory=" + cboCategory.SelectedValue}), True)
            Else
                Response.Redirect(NavigateUrl(TabId), True)
            End If
        Else
            ' The page is reset to 0 before InitPage so the new category starts on its first page
            ' instead of keeping an index from the old one.
            CurCatalog = cboCategory.SelectedValue
            MyArticleList.CurPage = 0
            MyArticleList.InitPage()
        End If
    End Sub

    ''' <summary>
    ''' Handles deep links first, then role gating and list wiring. Binding and button visibility
    ''' follow only on the first request, because postbacks keep the earlier state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' ArticleID is honored only when smid equals this module's ID, so other instances on
            ' the same tab ignore it. A non-numeric smid throws here and ends up in the Catch
            ' block.
            If Not (Request("ArticleID") Is Nothing) AndAlso (Not (Request("smid") Is Nothing)) AndAlso CType(Request("smid"), Integer) = ModuleId Then
                ArticleID = CInt(Request("ArticleID"))
                ' A configured view tab other than the current one receives the same smid and
                ' ArticleID. Response.Redirect with no second argument ends the response.
                If Not Null.IsNull(ViewTab) And ViewTab <> TabId Then
                    Response.Redirect(NavigateUrl(ViewTab, "", New String(1) {"smid=" + ModuleId.ToString, "ArticleID=" + ArticleID.ToString}))
                End If
            End If
            ' Users who are neither editors nor in the allowed roles get a hidden module, and none
            ' of the setup below runs.
            If Not ShowMe Then
                pubModule.HideMe(Me)
                Return
            End If

            ' Only editors see this warning, and only while no view tab is configured.
            If Null.IsNull(ViewTab) And IsEditable Then
                Skins.Skin.AddModuleMessage(Me, Localization.GetString("AssignViewTab", LocalResourceFile), Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning)
            End If

            cmdNewContent.Text = NewContent
            ' These assignments come before the IsPostBack test, so postback event handlers such
            ' as cboCategory_SelectedIndexChanged find a configured list when they call InitPage.
            ' In ASP.NET, those handlers run after Page_Load.
            Dim ds As BaseDataSource = New DNNArticleDataSource
            MyArticleList.DataSource = ds

            MyArticleList.ModuleID = Me.ModuleId
            MyArticleList.TabID = Me.TabId
            MyArticleList.ModulePath = Me.ModulePath
            MyArticleList.Settings = Me.Settings
            MyArticleList.UserID = Me.UserId
            MyArticleList.IsEditable = Me.IsEditable
            MyArticleList.ParentModule = Me
            cmdRSS.NavigateUrl = RssURL
            cmdRSS.Visible = EnableRSS

            If Not (Page.IsPostBack) Then
                ' BindCategory returns False when the module has no categories. The Else branch
                ' then hides every control and shows only lbNoCategory.
                If BindCategory() Then
                    If MyArticleList.CanAdd Then
                        cmdNewContent.Visible = True
                    Else
                        cmdNewContent.Visible = False
                    End If

                    ' The category from the URL is applied after BindCategory, so it overrides the
                    ' selection BindCategory chose. The setter also moves the dropdown to that
                    ' value.
                    If Not Request("ArticleCategory") Is Nothing AndAlso (Not Request("smid") Is Nothing) AndAlso CType(Request("smid"), Integer) = ModuleId Then
                        ''专门为导航传参数准备.
                        CurCatalog = Request("ArticleCategory")
                    End If

                    ' InitPage runs only after CurCatalog has its final value for this request.
                    MyArticleList.InitPage()

                    lbNoCategory.Visible = False

                    cmdCommentManagement.Visible = (IsEditable Or PortalSecurity.IsInRoles(ApproveCommentRoles))
                    If MyArticleList.CanApprove Or IsEditable Then
                        cmdUnApproved.Visible = True
                    Else
                        cmdUnApproved.Visible = False
                    End If

                    ' UserId is Null.NullInteger for anonymous users. ShowMyArticles already
                    ' returns False for them, so either test hides all three personal buttons.
                    If Null.IsNull(UserId) Or Not ShowMyArticles Then
                        cmdMyArticles.Visible = False
                        cmdMyComments.Visible = False
                        cmdCommentsofMyArticle.Visible = False
                    Else
                        cmdMyArticles.Visible = True
                        cmdMyComments.Visible = True
                        cmdCommentsofMyArticle.Visible = True
                    End If

                    ' Editors always get the content panel and template editor, whatever the role
                    ' settings say.
                    If PortalSecurity.IsInRoles(ContentManagementRoles) Or IsEditable Then
                        panelContent.Visible = True
                    Else
                        panelContent.Visible = False
                    End If
                    If PortalSecurity.IsInRoles(LayoutDesignerRoles) Or IsEditable Then
                        cmdTemplateEditor.Visible = True
                    Else
                        cmdTemplateEditor.Visible = False
                    End If
                Else
                    lbNoCategory.Visible = True
                    cmdNewContent.Visible = False
                    lbCategory.Visible = False
                    cboCategory.Visible = False
                    MyArticleList.Visible = False
                    cmdCommentManagement.Visible = False
                    cmdMyArticles.Visible = False
                    cmdUnApproved.Visible = False
                    panelContent.Visible = False
                    cmdTemplateEditor.Visible = False
                    cmdMyComments.Visible = False
                    cmdCommentsofMyArticle.Visible = False
                End If
            End If

        Catch exc As Exception    'Module failed to load
            ' Any failure in the load, including a bad smid or ArticleID cast, is reported in the
            ' module's place instead of breaking the page.
            ProcessModuleLoadException(Me, exc)
        End Try


    End Sub

#End Region

#Region "Public"
    ''' <summary>
    ''' The setting is an Object and is converted to Integer on return. A missing or empty value
    ''' gives 0, which selects in-place paging in cboCategory_SelectedIndexChanged.
    ''' </summary>
    Public ReadOnly Property Navtype() As Integer
        Get
            If Me.Settings("Navtype") IsNot Nothing AndAlso CStr(Me.Settings("Navtype")) <> "" Then
                Return Me.Settings("Navtype")
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Controls whether BindCategory prepends the all-articles entry. It defaults to False.
    ''' </summary>
    Public ReadOnly Property ShowALLArticles() As Boolean
        Get
            If Me.Settings("ShowALLArticles") IsNot Nothing AndAlso CStr(Me.Settings("ShowALLArticles")) <> "" Then
                Return Me.Settings("ShowALLArticles")
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Passed as the last argument to CategoryController.GetByModules. It defaults to False when
    ''' the setting is absent or empty.
    ''' </summary>
    Public ReadOnly Property CheckPermission() As Boolean
        Get
            Dim _result As Boolean = False
            If Me.Settings("CheckPermission") IsNot Nothing AndAlso CStr(Me.Settings("CheckPermission")) <> "" Then
                _result = Me.Settings("CheckPermission")
            End If

            Return _result
        End Get
    End Property

    ''' <summary>
    ''' Unlike most flags here, RSS defaults to on when the setting is absent.
    ''' </summary>
    Public ReadOnly Property EnableRSS() As Boolean
        Get
            If Me.Settings("EnableRSS") IsNot Nothing AndAlso CStr(Me.Settings("EnableRSS")) <> "" Then
                Return Me.Settings("EnableRSS")
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Points at the RSSList control of this tab, identified by mid.
    ''' </summary>
    Public ReadOnly Property RssURL() As String
        Get
            Dim _RssUrl As String = NavigateUrl(TabId, "RSSList", "mid=" & ModuleId.ToString)
            Return _RssUrl
        End Get
    End Property
#End Region
#Region "Private"
    ''' <summary>
    ''' Each role property returns an empty string when its setting is missing. That string is then
    ''' handed to PortalSecurity.IsInRoles.
    ''' </summary>
    Private ReadOnly Property ApproveCommentRoles() As String
        Get
            If Me.Settings("ApproveCommentRoles") IsNot Nothing AndAlso CStr(Me.Settings("ApproveCommentRoles")) <> "" Then
                Return Me.Settings("ApproveCommentRoles")
            Else
                Return ""
            End If
        End Get
    End Property

    Private ReadOnly Property ContentManagementRoles() As String
        Get
            If Me.Settings("ContentManagementRoles") IsNot Nothing AndAlso CStr(Me.Settings("ContentManagementRoles")) <> "" Then
                Return Me.Settings("ContentManagementRoles")
            Else
                Return ""
            End If
        End Get
    End Property

    Private ReadOnly Property LayoutDesignerRoles() As String
        Get
            If Me.Settings("LayoutDesignerRoles") IsNot Nothing AndAlso CStr(Me.Settings("LayoutDesignerRoles")) <> "" Then
                Return Me.Settings("LayoutDesignerRoles")
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Kept in ViewState so the value survives postbacks. Null.NullInteger means no article has
    ''' been requested.
    ''' </summary>
    Private Property ArticleID() As Integer
        Get
            If Not ViewState("ArticleID") Is Nothing Then
                Return CInt(ViewState("ArticleID"))
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("ArticleID") = Value
        End Set
    End Property

    Private ReadOnly Property ShowMeOnlyToAdmin() As Boolean
        Get
            If Me.Settings("ShowOnlyToAdmin") IsNot Nothing AndAlso CStr(Me.Settings("ShowOnlyToAdmin")) <> "" Then
                Return Me.Settings("ShowOnlyToAdmin")
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Editors always see the module, whatever ShowMetoRoles contains.
    ''' </summary>
    Private ReadOnly Property ShowMe() As Boolean
        Get
            Return PortalSecurity.IsInRoles(ShowMetoRoles) Or IsEditable
        End Get
    End Property

    ''' <summary>
    ''' Fallback chain: an explicit ShowMeToRoles wins. If it is empty and ShowOnlyToAdmin is true,
    ''' the portal's administrator role name is used; otherwise "All Users". For example,
    ''' ShowMeToRoles "" with ShowOnlyToAdmin "True" yields the administrator role name.
    ''' </summary>
    Private ReadOnly Property ShowMetoRoles() As String
        Get
            Dim _roless As String = CStr(Me.Settings("ShowMeToRoles"))
            If _roless = "" Then
                If CStr(Me.Settings("ShowOnlyToAdmin")) <> "" AndAlso Me.Settings("ShowOnlyToAdmin") Then
                    _roless = PortalSettings.AdministratorRoleName
                Else
                    _roless = "All Users"
                End If
            End If

            Return _roless
        End Get
    End Property
#End Region

#Region "Public"

    ''' <summary>
    ''' Anonymous users always get False. For logged-in users the setting can switch the personal
    ''' buttons off, and they default to on.
    ''' </summary>
    Private ReadOnly Property ShowMyArticles() As Boolean
        Get
            If Me.Settings("ShowMyArticles") IsNot Nothing AndAlso CStr(Me.Settings("ShowMyArticles")) <> "" Then
                Return CBool(Me.Settings("ShowMyArticles")) And Not Null.IsNull(UserId)
            Else
                Return Not Null.IsNull(UserId)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The list stores the category as an integer, so the getter returns its string form. The
    ''' setter parses with Integer.Parse, so non-numeric input throws, and it also moves
    ''' cboCategory's selection to the value.
    ''' </summary>
    Public Property CurCatalog() As String
        Get
            Dim _Catalog As String = MyArticleList.CurCatalog.ToString
            Return _Catalog
        End Get
        Set(ByVal Value As String)
            MyArticleList.CurCatalog = Integer.Parse(Value)
            cboCategory.SelectedValue = Value
        End Set
    End Property

    Public ReadOnly Property DisplayCategory() As Boolean
        Get
            ' An unset setting shows the category label and dropdown.
            If Not Null.IsNull(Me.Settings("DisplayCategory")) Then
                Return CBool(Me.Settings("DisplayCategory"))
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Null.NullInteger when unset, which Page_Load tests before redirecting and before
    ''' showing the editor warning.
    ''' </summary>
    Public ReadOnly Property ViewTab() As Integer
        Get
            If CStr(Me.Settings("ViewTab")) <> "" Then
                Return CType(Me.Settings("ViewTab"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
    End Property

    ''' <summary>
    ''' Custom button text wins; otherwise the localized default for cmdNewContent is used.
    ''' </summary>
    Public ReadOnly Property NewContent() As String
        Get
            If CStr(Me.Settings("NewContent")) <> "" Then
                Return CType(Me.Settings("NewContent"), String)
            Else
                Return Localization.GetString("cmdNewContent.Text", LocalResourceFile)
            End If
        End Get
    End Property

    ''' <summary>
    ''' These return the raw setting, which can be Nothing. VB compares a Nothing string as equal to
    ''' "", so the &lt;&gt; "" checks at the call sites skip replacement when the setting is
    ''' missing.
    ''' </summary>
    Public ReadOnly Property ReplaceArticleWith() As String
        Get
            Return Me.Settings("ReplaceArticleWith")
        End Get
    End Property
    Public ReadOnly Property ReplaceArticlesWith() As String
        Get
            Return Me.Settings("ReplaceArticlesWith")
        End Get
    End Property
    Public ReadOnly Property ReplaceCategoryWith() As String
        Get
            Return Me.Settings("ReplaceCategoryWith")
        End Get
    End Property
    Public ReadOnly Property ReplaceCategoriesWith() As String
        Get
            Return Me.Settings("ReplaceCategoriesWith")
        End Get
    End Property

#End Region

#Region "Private"

    ''' <summary>
    ''' Fills cboCategory from the module's categories and applies DisplayCategory. It then
    ''' reconciles the dropdown with CurCatalog and returns whether any category exists.
    ''' </summary>
    Private Function BindCategory() As Boolean
        Dim objCatgs As New CategoryController
        Dim ar As ArrayList = objCatgs.GetByModules(ModuleId, False, True, CheckPermission)
        If ShowALLArticles Then
            Dim objCatgInfo As New CategoryInfo
            objCatgInfo.Title = Localization.GetString("AllArticle.Text", LocalResourceFile)
            If ReplaceArticlesWith <> "" Then
                objCatgInfo.Title = objCatgInfo.Title.Replace("Articles", ReplaceArticlesWith)
            End If
            ' Null.NullInteger is -1, matching the "-1" value checked in
            ' cboCategory_SelectedIndexChanged.
            objCatgInfo.ItemID = Null.NullInteger
            ' The all-articles entry is inserted only when real categories exist, so a module with
            ' none still returns False below.
            If ar.Count > 0 Then
                ar.Insert(0, objCatgInfo)
            End If
        End If
        cboCategory.DataValueField = "ItemID"
        cboCategory.DataTextField = "Title"
        cboCategory.DataSource = ar
        cboCategory.DataBind()

        Dim CategoryVisible As Boolean = Me.DisplayCategory
        If CategoryVisible Then
            lbCategory.Visible = True
            cboCategory.Visible = True
        Else
            lbCategory.Visible = False
            cboCategory.Visible = False
        End If

        If ar.Count = 0 Then
            Return False
        Else
            ' If the list's current category is among the items, it is selected. Otherwise
            ' CurCatalog adopts the dropdown's default first item. Example: items -1 (all), 5, 8
            ' and a stored category 12 give CurCatalog "-1".
            If cboCategory.Items.FindByValue(CurCatalog) IsNot Nothing Then
                cboCategory.ClearSelection()
                cboCategory.Items.FindByValue(CurCatalog).Selected = True
            Else
                CurCatalog = cboCategory.SelectedValue
            End If
            Return True
        End If
    End Function

#End Region

#Region "Optional Interfaces"

    ''' <summary>
    ''' Builds ten edit-level actions, each opening a module control through EditUrl. The first uses
    ''' the default edit control, and the rest pass a control key.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            'List all the Actions that the control can handle
            Dim Actions As New ModuleActionCollection
            Actions.Add(GetNextActionID, Localization.GetString("AddContent.Action", LocalResourceFile), "EditContent.Action", "", "", EditUrl, False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("CategoryList.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("CategoryList"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("ArticleList.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("ArticleList"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("TagList.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("TagList"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("ExtraFieldList.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("ExtraFieldList"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("CommentManagement.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("CommentManagement"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("ImportFromAnnouncements.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("ImportFromAnnouncements"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("TemplateEditor.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("TemplateEditor"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("ImportTemplateEditor.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("ImportTemplateEditor"), False, SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("CSSEditor.Text", LocalResourceFile), "EditContent.Action", "", "", EditUrl("CSSEditor"), False, SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

#End Region

#Region " Members "

    ''' <summary>
    ''' Lets another module on the page switch this module's category. Unlike the dropdown handler,
    ''' it calls InitPage without resetting CurPage.
    ''' </summary>
    Public Sub OnModuleCommunication(ByVal s As Object, ByVal e As Communications.ModuleCommunicationEventArgs) Implements Communications.IModuleListener.OnModuleCommunication
        Dim _CatalogID As Integer
        If Not Integer.TryParse(e.Target, _CatalogID) Then Return
        ' Only messages whose Target equals this module's ID are handled. Text containing "a:"
        ' is left alone. Any other text that is not an integer category ID is ignored.
        If _CatalogID = ModuleId AndAlso (e.Text.IndexOf("a:") < 0) Then
            Dim Curcatalogid As Int32
            ' A Text that is not an integer leaves the category unchanged.
            If Not Integer.TryParse(e.Text, Curcatalogid) Then Return
            CurCatalog = Curcatalogid.ToString
            MyArticleList.InitPage()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The isUsingAdminSin setting defaults to True when absent or empty. The Else branch adds the
    ''' active tab's SkinSrc and ContainerSrc, each with its last five characters removed, alongside
    ''' mid.
    ''' </summary>
    Private Function GetControlURL(ByVal key As String) As String
        Dim _result As String = ""
        Dim UsingAdminSin As Boolean = True
        If CStr(Me.Settings("isUsingAdminSin")) <> "" Then
            UsingAdminSin = Me.Settings("isUsingAdminSin")
        End If
        If UsingAdminSin Then
            _result = NavigateUrl(TabId, key, "mid=" & ModuleId.ToString)
        Else
            _result = NavigateUrl(TabId, key, New String(2) {"mid=" + ModuleId.ToString, "SkinSrc=" + PortalSettings.ActiveTab.SkinSrc.Substring(0, PortalSettings.ActiveTab.SkinSrc.Length - 5), "ContainerSrc=" + PortalSettings.ActiveTab.ContainerSrc.Substring(0, PortalSettings.ActiveTab.ContainerSrc.Length - 5)})
        End If
        Return _result
    End Function

    ''' <summary>
    ''' Every button handler below follows the same pattern: build a control URL through
    ''' GetControlURL, redirect with the response ended, and report any exception in the module.
    ''' </summary>
    Protected Sub cmdUnApproved_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUnApproved.Click
        Try
            Response.Redirect(GetControlURL("UnApprovedArticles"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdArticleList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdArticleList.Click
        Try
            Response.Redirect(GetControlURL("ArticleList"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCategoryList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCategoryList.Click
        Try
            Response.Redirect(GetControlURL("CategoryList"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdExtraFields_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExtraFields.Click
        Try
            Response.Redirect(GetControlURL("ExtraFieldList"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdTagList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTagList.Click
        Try
            Response.Redirect(GetControlURL("TagList"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdTemplateEditor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTemplateEditor.Click
        Try
            Response.Redirect(GetControlURL("TemplateEditor"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub cmdCommentManagement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCommentManagement.Click
        Try
            Response.Redirect(GetControlURL("CommentManagement"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub cmdMyArticles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMyArticles.Click
        Try
            Response.Redirect(GetControlURL("MyArticles"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Null.NullInteger as the article ID asks pubModule for the edit URL of a new article, with
    ''' the current tab passed in both tab positions.
    ''' </summary>
    Private Sub cmdNewContent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNewContent.Click
        Try
            Response.Redirect(pubModule.GetArticleEditURL(Null.NullInteger, Me.ModuleId, Me.TabId, Me.PortalSettings, Me.TabId, False), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try


    End Sub

    ''' <summary>
    ''' Labels are set on every request, including postbacks, so replacements never stack on text
    ''' already replaced.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        lbCategory.Text = Localization.GetString("lbCategory", LocalResourceFile)
        cmdUnApproved.Text = Localization.GetString("cmdUnApproved", LocalResourceFile)
        cmdMyArticles.Text = Localization.GetString("cmdMyArticles", LocalResourceFile)
        cmdCategoryList.Text = Localization.GetString("CategoryList.Text", LocalResourceFile)
        cmdArticleList.Text = Localization.GetString("ArticleList.Text", LocalResourceFile)

        ' Plurals are replaced before singulars, because "Category" also matches inside
        ' "Categories". With ReplaceCategoriesWith "Topics" and ReplaceCategoryWith "Topic",
        ' "Categories" becomes "Topics" first, and the singular pass then finds nothing to change.
        If ReplaceCategoriesWith <> "" Then
            lbCategory.Text = lbCategory.Text.Replace("Categories", ReplaceCategoriesWith)
            cmdCategoryList.Text = cmdCategoryList.Text.Replace("Categories", ReplaceCategoriesWith)
        End If
        If ReplaceCategoryWith <> "" Then
            lbCategory.Text = lbCategory.Text.Replace("Category", ReplaceCategoryWith)
            cmdCategoryList.Text = cmdCategoryList.Text.Replace("Category", ReplaceCategoryWith)
        End If
        ' The same plural-before-singular order applies to "Articles" and "Article" in the three
        ' article-related buttons.
        If ReplaceArticlesWith <> "" Then
            cmdUnApproved.Text = cmdUnApproved.Text.Replace("Articles", ReplaceArticlesWith)
            cmdMyArticles.Text = cmdMyArticles.Text.Replace("Articles", ReplaceArticlesWith)
            cmdArticleList.Text = cmdArticleList.Text.Replace("Articles", ReplaceArticlesWith)
        End If
        If ReplaceArticleWith <> "" Then
            cmdUnApproved.Text = cmdUnApproved.Text.Replace("Article", ReplaceArticleWith)
            cmdMyArticles.Text = cmdMyArticles.Text.Replace("Article", ReplaceArticleWith)
            cmdArticleList.Text = cmdArticleList.Text.Replace("Article", ReplaceArticleWith)
        End If

    End Sub

    ''' <summary>
    ''' Opens the MyComments control for the current user.
    ''' </summary>
    Private Sub cmdMyComments_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMyComments.Click
        Try
            Response.Redirect(GetControlURL("MyComments"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the control listing comments on the current user's articles.
    ''' </summary>
    Private Sub cmdCommentsofMyArticle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCommentsofMyArticle.Click
        Try
            Response.Redirect(GetControlURL("CommentsOfMyArticles"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
End Class
