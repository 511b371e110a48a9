' Renders a DotNetNuke category tree for the article module chosen in the settings, with articles
' optionally listed under their categories. Page_Load builds the tree only on the first request:
' InitializeTree applies look-and-feel settings, then BindData calls AddSubNodes. AddSubNodes
' recurses through the categories, or defers each level to tvCategory_TreeNodePopulate when
' populate-on-demand is on. Category nodes hold the category ItemID as their value and article
' nodes hold "a:" plus the article id, and the selection handler uses that prefix to tell them
' apart. When inter-module communication is on, clicks post back and either redirect to an article
' or raise ModuleCommunication with the category id; otherwise nodes are plain links.
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules.Communications
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Security
Imports System.Web.UI.WebControls

Partial Public Class Category
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.Communications.IModuleCommunicator

    ''' <summary>
    ''' Raised only from tvCategory_SelectedNodeChanged for a category node while EnableIMC is true;
    ''' Text carries the node value (a category id) and Target the SelectedModule id.
    ''' </summary>
    Public Event ModuleCommunication As Entities.Modules.Communications.ModuleCommunicationEventHandler Implements Entities.Modules.Communications.IModuleCommunicator.ModuleCommunication

    ''' <summary>
    ''' Work happens only on the first request; postbacks skip building, so the tree shown after a
    ''' postback is the one the TreeView control kept from that first render.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then

                If TabId > 0 Then
                    ' The current tab is kept in session, where other code can read it as the
                    ' place to return to.
                    Session("DNNArticleReturnTab") = TabId

                End If

                ' Users who cannot edit the module get it hidden when the ShowOnlyToAdmin setting
                ' is on; Return skips building the tree entirely.
                If ShowMeOnlyToAdmin And Not IsEditable Then
                    pubModule.HideMe(Me)
                    Return
                End If
                ' Look-and-feel settings go onto the TreeView before any node is added.
                InitializeTree()
                BindData()
            End If
        Catch exc As Exception
            ' Errors from any step, including setting or request values that fail integer or
            ' boolean conversion, are handled here rather than breaking the page.
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Icon for category nodes that have no image of their own or when ShowCategoryImage is off; a
    ''' configured value is taken as relative to the portal home directory.
    ''' </summary>
    Public ReadOnly Property [TreeNodeImage] As String
        Get
            Dim _treeNodeIcon As String = ResolveUrl("~/images/icon_lists_16px.gif")
            If (Not Me.Settings("TreeNodeImage") Is Nothing) AndAlso Me.Settings("TreeNodeImage") <> "" Then
                _treeNodeIcon = Me.PortalSettings.HomeDirectory & CType(Me.Settings("TreeNodeImage"), String)
            End If
            Return _treeNodeIcon
        End Get
    End Property

    ''' <summary>
    ''' Gets the image used for collapsing nodes.
    ''' </summary>
    ''' <returns>The URL for the collapse image.</returns>
    Public ReadOnly Property [CollapseImageURL] As String
        Get
            Dim _CollapseImageUrl As String = ResolveUrl("~/images/min.gif")
            If (Not Me.Settings("CollapseImageUrl") Is Nothing) AndAlso Me.Settings("CollapseImageUrl") <> "" Then
                _CollapseImageUrl = Me.PortalSettings.HomeDirectory & CType(Me.Settings("CollapseImageUrl"), String)
            End If
            Return _CollapseImageUrl
        End Get
    End Property

    ''' <summary>
    ''' Unlike the collapse image, a configured expand image gets a "/" inserted between the home
    ''' directory and the setting value.
    ''' </summary>
    Public ReadOnly Property [ExpandImageUrl] As String
        Get
            Dim _ExpandImageUrl As String = ResolveUrl("~/images/max.gif")
            If (Not Me.Settings("ExpandImageUrl") Is Nothing) AndAlso Me.Settings("ExpandImageUrl") <> "" Then
                _ExpandImageUrl = Me.PortalSettings.HomeDirectory & "/" & CType(Me.Settings("ExpandImageUrl"), String)
            End If
            Return _ExpandImageUrl
        End Get
    End Property

    Public ReadOnly Property [SelectedNodeStyle] As String
        Get
            Dim _SelectedNodeStyle As String = "RALRORA_TreeNodeSelected"
            If Not Me.Settings("SelectedNodeStyle") Is Nothing AndAlso Me.Settings("SelectedNodeStyle") <> "" Then
                _SelectedNodeStyle = CStr(Me.Settings("SelectedNodeStyle"))
            End If
            Return _SelectedNodeStyle
        End Get
    End Property

    Public ReadOnly Property [NodeStyle] As String
        Get
            Dim _NodeStyle As String = "RALRORA_TreeNode"
            If Not Me.Settings("NodeStyle") Is Nothing AndAlso Me.Settings("NodeStyle") <> "" Then
                _NodeStyle = CStr(Me.Settings("NodeStyle"))
            End If
            Return _NodeStyle
        End Get
    End Property

    ''' <summary>
    ''' IMC is turned off whenever the selected article module sits on another tab than this one,
    ''' because a communication event can only reach modules on the same page; then nodes fall back
    ''' to navigation links.
    ''' </summary>
    Public ReadOnly Property [EnableIMC] As Boolean
        Get
            Dim _EnableIMC As Boolean = False
            If Not Me.Settings("EnableIMC") Is Nothing AndAlso Me.Settings("EnableIMC") <> "" Then
                _EnableIMC = CBool(Me.Settings("EnableIMC"))
            End If

            If pubModule.GetTabIDByModuleId(SelectedModule) <> TabId Then
                _EnableIMC = False
            End If


            Return _EnableIMC
        End Get
    End Property

    ''' <summary>
    ''' When true, BindData puts an extra "all categories" node at the top of the tree.
    ''' </summary>
    Public ReadOnly Property [ShowAllCategory] As Boolean
        Get
            Dim _ShowAllCategory As Boolean
            If Not Me.Settings("ShowAllCategories") Is Nothing AndAlso Me.Settings("ShowAllCategories") <> "" Then
                _ShowAllCategory = CBool(Me.Settings("ShowAllCategories"))
            Else
                _ShowAllCategory = False
            End If
            Return _ShowAllCategory
        End Get
    End Property


    Public ReadOnly Property [ShowLines] As Boolean
        Get
            Dim _ShowLines As Boolean
            If Not Me.Settings("DisplayCategoriesLines") Is Nothing AndAlso Me.Settings("DisplayCategoriesLines") <> "" Then
                _ShowLines = CBool(Me.Settings("DisplayCategoriesLines"))
            Else
                _ShowLines = True
            End If
            Return _ShowLines
        End Get
    End Property

    Public ReadOnly Property [CategoriesExpanded] As Boolean
        Get
            Dim _CategoriesExpanded As Boolean
            If Not Me.Settings("CategoriesExpanded") Is Nothing AndAlso Me.Settings("CategoriesExpanded") <> "" Then
                _CategoriesExpanded = CBool(Me.Settings("CategoriesExpanded"))
            Else
                _CategoriesExpanded = True
            End If
            Return _CategoriesExpanded
        End Get
    End Property

    ''' <summary>
    ''' When true, each category node is created collapsed and its children are fetched only when it
    ''' is expanded, through tvCategory_TreeNodePopulate.
    ''' </summary>
    Public ReadOnly Property [PopulateOnDemand] As Boolean
        Get
            Dim _PopulateOnDemand As Boolean
            If Not Me.Settings("PopulateOnDemand") Is Nothing AndAlso Me.Settings("PopulateOnDemand") <> "" Then
                _PopulateOnDemand = CBool(Me.Settings("PopulateOnDemand"))
            Else
                _PopulateOnDemand = False
            End If
            Return _PopulateOnDemand
        End Get
    End Property

    ''' <summary>
    ''' Indent in pixels per tree level; 15 when unset.
    ''' </summary>
    Public ReadOnly Property [NodeIndent] As Integer
        Get
            Dim _NodeIndent As Integer
            If Not Me.Settings("NodeIndent") Is Nothing AndAlso Me.Settings("NodeIndent") <> "" Then
                _NodeIndent = CInt(Me.Settings("NodeIndent"))
            Else
                _NodeIndent = 15
            End If
            Return _NodeIndent
        End Get
    End Property

    ''' <summary>
    ''' Controls whether AddSubNodes lists articles under each category; articles never appear at
    ''' the root level.
    ''' </summary>
    Public ReadOnly Property [DisplayArticle] As Boolean
        Get
            Dim _DisplayArticle As Boolean
            If Not Me.Settings("DisplayArticleinCategoryTree") Is Nothing AndAlso Me.Settings("DisplayArticleinCategoryTree") <> "" Then
                _DisplayArticle = CBool(Me.Settings("DisplayArticleinCategoryTree"))
            Else
                _DisplayArticle = False
            End If
            Return _DisplayArticle
        End Get
    End Property

    Public ReadOnly Property [ArticleImage] As String
        Get
            Dim _ArticleIcon As String = ResolveUrl("~/images/action_settings.gif")
            If (Not Me.Settings("ArticleIcon") Is Nothing) AndAlso Me.Settings("ArticleIcon") <> "" Then
                _ArticleIcon = Me.PortalSettings.HomeDirectory & "/" & CType(Me.Settings("ArticleIcon"), String)
            End If
            Return _ArticleIcon
        End Get
    End Property

    ''' <summary>
    ''' Null.NullInteger means titles are not shortened; AddSubNodes checks for that before
    ''' truncating.
    ''' </summary>
    Public ReadOnly Property [ArticleTitleLength] As Integer
        Get
            Dim _ArticleTitleLength As Integer

            If (Not Me.Settings("ArticleTitleLength") Is Nothing) AndAlso Me.Settings("ArticleTitleLength") <> "" Then
                _ArticleTitleLength = CInt(Me.Settings("ArticleTitleLength"))
            Else
                _ArticleTitleLength = Null.NullInteger
            End If
            Return _ArticleTitleLength
        End Get
    End Property

    ''' <summary>
    ''' Template turned into category node text by ProcessPropertyTokens; "[TITLE]" shows the
    ''' category title only.
    ''' </summary>
    Public ReadOnly Property [CategoryNodeTemplate] As String
        Get
            Dim _CategoryNodeTemplate As String
            If (Not Me.Settings("CategoryNodeTemplate") Is Nothing) AndAlso Me.Settings("CategoryNodeTemplate") <> "" Then
                _CategoryNodeTemplate = CStr(Me.Settings("CategoryNodeTemplate"))
            Else
                _CategoryNodeTemplate = "[TITLE]"
            End If

            Return _CategoryNodeTemplate
        End Get
    End Property



    ''' <summary>
    ''' Id of the article module whose categories are shown; when unset, AddSubNodes shows the error
    ''' label and builds nothing at the root.
    ''' </summary>
    Public ReadOnly Property [SelectedModule] As Integer
        Get
            Dim _SelectedModule As Integer
            _SelectedModule = Null.NullInteger
            If (Not Me.Settings("SelectedModule") Is Nothing) AndAlso Me.Settings("SelectedModule") <> "" Then
                _SelectedModule = CInt(Me.Settings("SelectedModule"))
            End If
            Return _SelectedModule
        End Get
    End Property


    ''' <summary>
    ''' When set, category links go to this article-list module's tab instead of the selected
    ''' module's tab.
    ''' </summary>
    Public ReadOnly Property [SelectedArticleList] As Integer
        Get
            Dim _SelectedArticleList As Integer = Null.NullInteger
            If (Not Me.Settings("SelectedArticleList") Is Nothing) AndAlso Me.Settings("SelectedArticleList") <> "" Then
                _SelectedArticleList = CInt(Me.Settings("SelectedArticleList"))
            End If
            Return _SelectedArticleList
        End Get
    End Property

    ''' <summary>
    ''' Category whose children form the tree's first level; when unset or not found, the top-level
    ''' categories of SelectedModule are used.
    ''' </summary>
    Public ReadOnly Property [SelectedCategory] As Integer
        Get
            Dim _SelectedCategory As Integer = Null.NullInteger
            If (Not Me.Settings("SelectedCategory") Is Nothing) AndAlso Me.Settings("SelectedCategory") <> "" Then
                _SelectedCategory = CInt(Me.Settings("SelectedCategory"))
            End If
            Return _SelectedCategory
        End Get
    End Property
    Protected ReadOnly Property [ShowMeOnlyToAdmin] As Boolean
        Get
            Dim _ShowMeOnlyToAdmin As Boolean
            If Not Me.Settings("ShowOnlyToAdmin") Is Nothing AndAlso Me.Settings("ShowOnlyToAdmin") <> "" Then
                _ShowMeOnlyToAdmin = CBool(Me.Settings("ShowOnlyToAdmin"))
            Else
                _ShowMeOnlyToAdmin = False
            End If
            Return _ShowMeOnlyToAdmin
        End Get
    End Property


    ''' <summary>
    ''' Read from the selected article module's settings, not from this module's, so both modules
    ''' filter by view roles in the same way.
    ''' </summary>
    Public ReadOnly Property [CheckPermission] As Boolean
        Get
            Dim objMC As New Entities.Modules.ModuleController
            Dim moduleSettings As Hashtable = objMC.GetModuleSettings(SelectedModule)

            Dim _CheckPermission As Boolean = False
            If Not moduleSettings Is Nothing AndAlso Not moduleSettings.Item("CheckPermission") Is Nothing AndAlso moduleSettings.Item("CheckPermission") <> "" Then
                _CheckPermission = CBool(moduleSettings.Item("CheckPermission"))
            End If

            Return _CheckPermission
        End Get
    End Property
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Add a set of subnodes to the parent node
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Private Sub AddSubNodes(ByVal nodecol As TreeNodeCollection, ByVal o As CategoryInfo)

        ' Builds one level of nodes into nodecol: children of o, or root categories of
        ' SelectedModule when o is Nothing. Articles of o are added after its subcategories.
        Dim c As New CategoryController
        Dim mycategories As ArrayList


        If Not (o Is Nothing) Then
            mycategories = c.GetByParentWithOrder(o.ModuleID, o.ItemID, Me.CategoryViewOrder)
        Else
            Dim categories As ArrayList

            ' Without a module there is nothing to query, so the error label is shown and the
            ' level stays empty.
            Dim mid As Integer = SelectedModule
            If Null.IsNull(mid) = True Then
                Me.lbError.Visible = True
                Exit Sub
            End If

            ' All categories of the module are loaded in CategoryViewOrder and then filtered to
            ' the roots below.
            categories = c.GetByModulesWithOrder(mid, False, True, Me.CategoryViewOrder)
            mycategories = New ArrayList
            '顶层分类为ParentId==-1
            For Each objCategory As CategoryInfo In categories
                If objCategory.ParentID < 0 Then
                    mycategories.Add(objCategory)
                End If
            Next
        End If

        For Each co As CategoryInfo In mycategories
            ' With permission checking off every category is shown; with it on, only those with no
            ' view roles or whose roles include the current user.
            If CheckPermission = False Or (co.ViewRoles = "" Or PortalSecurity.IsInRoles(co.ViewRoles)) Then


                Dim t As TreeNode = Me.GetTreeNode(co)

                ' Must be set before the node is added so the TreeView treats it as expandable
                ' even though it has no children yet.
                If PopulateOnDemand Then
                    t.Expanded = False
                    t.PopulateOnDemand = True
                End If
                nodecol.Add(t)
                'If we are populating on demand we should not add any subnodes
                If Not PopulateOnDemand Then
                    'Add the default expanded state
                    t.Expanded = CategoriesExpanded
                    'Handle recursive call
                    AddSubNodes(t.ChildNodes, co)
                End If



            End If
        Next

        '
        '   输出文章
        '   Display Article
        Dim tp As New TokenProcessor

        ' Articles are listed only under a real parent category, so the root level (o is Nothing)
        ' never gets any.
        If (o IsNot Nothing) AndAlso DisplayArticle Then
            Dim objDNNArticleController As New DNNArticleController
            ' Fetches the active, approved articles of this category in ViewOrder, with all
            ' featured states allowed, for the current user.
            Dim articles As List(Of DNNArticleInfo) = objDNNArticleController.GetTopArticlesBySQL(Null.NullInteger, Null.NullInteger.ToString, o.ItemID.ToString, ViewOrder, -1, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, UserId, False, Null.NullInteger, Null.NullDate, Null.NullDate)

            For Each article As DNNArticleInfo In articles
                If CheckPermission = False Or (article.ViewRoles = "" Or PortalSecurity.IsInRoles(article.ViewRoles)) Then
                    Dim t As New TreeNode
                    ' The article title comes from TokenProcessor with the fixed "[TITLE]"
                    ' template; the category node template does not apply to articles.
                    Dim str_Article_Title As String = tp.ProcessTokens(article, "[TITLE]", Me.TabId, Me.Settings, Me.PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")

                    ' Example: with length 10, "Hello wonderful world" becomes "Hello wond..."
                    ' with the full text as tooltip.
                    If Not Null.IsNull(ArticleTitleLength) AndAlso str_Article_Title.Length > ArticleTitleLength Then
                        t.Text = str_Article_Title.Substring(0, ArticleTitleLength) & "..."
                        t.ToolTip = str_Article_Title
                    Else
                        t.Text = str_Article_Title
                        t.ToolTip = str_Article_Title
                    End If
                    ' The "a:" prefix marks an article node; tvCategory_SelectedNodeChanged strips
                    ' it to get the article id. Nodes built here never have PopulateOnDemand set,
                    ' so the integer parse in TreeNodePopulate does not receive these values.
                    t.Value = "a:" & article.ItemId.ToString
                    t.Expanded = True
                    t.ImageUrl = Me.ArticleImage

                    ' Without IMC the node becomes a link and is highlighted when the request's
                    ' smid and ArticleID both match this article. With IMC it has no URL, so a
                    ' click posts back to the selection handler.
                    If Not Me.EnableIMC Then
                        If Not Me.Request("smid") Is Nothing AndAlso CType(Me.Request("smid"), System.Int32) = article.ModuleId Then
                            If Not Me.Request("ArticleID") Is Nothing AndAlso CType(Me.Request("ArticleID"), System.Int32) = article.ItemId Then
                                t.Selected = True
                            End If
                        End If

                        t.NavigateUrl = TokenProcessor.GetViewURL(article, Me.ViewTabID)
                    End If


                    ' The final tooltip is the article's stored title, replacing the processed
                    ' title set above.
                    t.ToolTip = article.Title
                    nodecol.Add(t)
                End If

            Next

        End If

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Get the treenode for the input category
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Private Function GetTreeNode(ByVal so As CategoryInfo) As TreeNode
        ' Builds a single category node: text from the template, value as the category id, image,
        ' tooltip and, when links are on, the target URL.
        Dim t As New TreeNode
        t.Text = pubModule.ProcessPropertyTokens(so, GetType(CategoryInfo), Me.CategoryNodeTemplate)
        t.Value = CType(so.ItemID, String)
        t.Expanded = CategoriesExpanded
        ' The category's own image is used only when it has one and ShowCategoryImage is on;
        ' otherwise the shared tree icon.
        If (Not so.ImagePath = "") And ShowCategoryImage Then
            t.ImageUrl = Me.PortalSettings.HomeDirectory & so.ImagePath
        Else
            t.ImageUrl = TreeNodeImage
        End If
        ' Links are added only when IMC is off, since with IMC a click must post back to raise the
        ' event.
        If EnableIMC = False And EnableCategoryLink = True Then
            ' The node is highlighted when the request's smid equals the category's module and
            ' ArticleCategory equals its id.
            If Not Me.Request("smid") Is Nothing AndAlso CType(Me.Request("smid"), System.Int32) = so.ModuleID Then
                If Not Me.Request("ArticleCategory") Is Nothing AndAlso CType(Me.Request("ArticleCategory"), System.Int32) = so.ItemID Then
                    t.Selected = True
                End If
            End If
            ' Example: category 7 of module 12 with no article list links with ArticleCategory=7
            ' and smid=12. With list module 30 it instead links to that module's tab with cid=7,
            ' smid=30 and tmid set to SelectedModule.
            If DotNetNuke.Common.Utilities.Null.IsNull(SelectedArticleList) Then
                t.NavigateUrl = Globals.NavigateURL(pubModule.GetSelectedTab(SelectedModule), "", New String() {"ArticleCategory=" & so.ItemID.ToString, "smid=" & so.ModuleID.ToString})
            Else
                t.NavigateUrl = Globals.NavigateURL(pubModule.GetSelectedTab(SelectedArticleList), "", New String() {"cid=" & so.ItemID.ToString, "smid=" & SelectedArticleList.ToString, "tmid=" & SelectedModule.ToString})
            End If
        End If


        ' The description is preferred as tooltip; the title is used when the description is
        ' empty.
        If so.Description <> "" Then
            t.ToolTip = so.Description
        Else
            t.ToolTip = so.Title
        End If

        Return t
    End Function

#Region " Private Methods "
    ''' <summary>
    ''' The optional "all categories" node is added first, so it stays above every real category.
    ''' </summary>
    Private Sub BindData()
        If Me.ShowAllCategory Then
            Dim objCategoryTemp As New CategoryInfo
            objCategoryTemp.Title = Localization.GetString("AllCategories.Text", LocalResourceFile)
            ' This node carries Null.NullInteger as its id; it is not flagged for
            ' populate-on-demand, so it stays a single leaf.
            objCategoryTemp.ItemID = Null.NullInteger
            Dim t As TreeNode = Me.GetTreeNode(objCategoryTemp)
            Me.tvCategory.Nodes.Add(t)
        End If

        Dim objCategoryController As New CategoryController()
        ' The starting category is looked up within SelectedModule; a Nothing result makes
        ' AddSubNodes start from the module's root categories.
        Dim objCategoryInfo As CategoryInfo = objCategoryController.Get(Me.SelectedCategory, Me.SelectedModule)

        ' With multi-language on, the title is swapped for the current language's version.
        If (objCategoryInfo IsNot Nothing) AndAlso pubModule.EnableMultiLanguage(Me.SelectedModule) Then
            objCategoryInfo.Title = objCategoryInfo.GetTitle(pubModule.CurrentLanguage)
        End If

        AddSubNodes(Me.tvCategory.Nodes, objCategoryInfo)



    End Sub

    ''' <summary>
    ''' When unset, links follow IMC: shown when IMC is off and left out when it is on. GetTreeNode
    ''' still adds links only when IMC is off.
    ''' </summary>
    Protected ReadOnly Property EnableCategoryLink As Boolean
        Get
            If Me.Settings("EnableCategoryLink") <> "" Then
                Return CBool(Me.Settings("EnableCategoryLink"))
            Else
                Return Not EnableIMC
            End If
        End Get
    End Property

    Protected ReadOnly Property [ShowCategoryImage] As Boolean
        Get
            Dim _ShowCategoryImage As Boolean
            If Me.Settings("ShowCategoryImage") <> "" Then
                _ShowCategoryImage = CBool(Me.Settings("ShowCategoryImage"))
            Else
                _ShowCategoryImage = True
            End If
            Return _ShowCategoryImage
        End Get
    End Property

    ''' <summary>
    ''' The module's own ViewTab setting wins. Otherwise the selected article module's ViewTab is
    ''' used, and Null.NullInteger when neither is set.
    ''' </summary>
    Protected ReadOnly Property [ViewTabID] As Integer
        Get
            If Not (Me.Settings("ViewTab") = "") AndAlso Null.IsNull(CInt(Me.Settings("ViewTab"))) = False Then
                Return CInt(Me.Settings("ViewTab"))
            Else
                '尝试从选定的分类模块中取值
                Dim objMC As New Entities.Modules.ModuleController
                Dim moduleSettings As Hashtable = objMC.GetModuleSettings(SelectedModule)
                If moduleSettings("ViewTab") IsNot Nothing AndAlso (Not CType(moduleSettings("ViewTab"), String) = "") Then

                    Return CInt(moduleSettings("ViewTab"))
                Else
                    Return Null.NullInteger
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Runs before BindData so the images, indent, lines and CSS classes apply to every node added
    ''' later.
    ''' </summary>
    Private Sub InitializeTree()
        Me.tvCategory.CollapseImageUrl = CollapseImageURL
        Me.tvCategory.ExpandImageUrl = ExpandImageUrl
        Me.tvCategory.NodeIndent = NodeIndent
        Me.tvCategory.ShowLines = ShowLines
        Me.tvCategory.SelectedNodeStyle.CssClass = SelectedNodeStyle
        ' The same class goes on nodes, leaf nodes and the TreeView itself.
        Me.tvCategory.NodeStyle.CssClass = NodeStyle
        Me.tvCategory.CssClass = NodeStyle   '＃＃＃＃　注意到没有，如果不添加这个设置，所以的NodeStyle都不起作用，吃饱了撑的。
        Me.tvCategory.LeafNodeStyle.CssClass = NodeStyle


    End Sub

    ''' <summary>
    ''' Acts only when IMC is on; with IMC off clicks are links or do nothing.
    ''' </summary>
    Private Sub tvCategory_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvCategory.SelectedNodeChanged
        If EnableIMC Then
            'Select the Articles associated with this category
            If Me.tvCategory.SelectedNode.Value.StartsWith("a:") Then
                ' Article nodes redirect to the view tab with the article id, the selected module
                ' and this tab as reftab; the True argument ends the current response.
                Response.Redirect(Globals.NavigateURL(ViewTabID, "", "ArticleID=" & Me.tvCategory.SelectedNode.Value.Replace("a:", ""), "smid=" & SelectedModule.ToString, "reftab=" & TabId.ToString), True)
            Else
                ' Category nodes send their value to the selected module through
                ' ModuleCommunication instead of navigating.
                Dim objArgs As New ModuleCommunicationEventArgs()
                objArgs.Text = tvCategory.SelectedNode.Value
                objArgs.Target = Me.SelectedModule.ToString()
                RaiseEvent ModuleCommunication(Me, objArgs)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called for nodes flagged PopulateOnDemand, which are only category nodes, so the value
    ''' parses as an integer category id. The category is reloaded and its children and articles are
    ''' built as one more level.
    ''' </summary>
    Private Sub tvCategory_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvCategory.TreeNodePopulate
        Dim parentId As Integer = System.Int32.Parse(e.Node.Value)
        Dim c As New CategoryController
        Dim o As CategoryInfo = c.Get(parentId, Me.SelectedModule)
        AddSubNodes(e.Node.ChildNodes, o)
    End Sub

    ''' <summary>
    ''' Ordering passed to the article query. Example: OrderField "Title" and Order "DESC" give
    ''' "Title DESC"; with no OrderField the default " ViewOrder  " is used.
    ''' </summary>
    Public ReadOnly Property [ViewOrder] As String
        Get
            Dim _ViewOrder As String = " ViewOrder  "
            If Me.Settings("OrderField") IsNot Nothing Then
                _ViewOrder = CType(Me.Settings("OrderField"), String)
                If Me.Settings("Order") IsNot Nothing Then
                    _ViewOrder = _ViewOrder & " " & CType(Me.Settings("Order"), String)
                End If
            End If

            Return _ViewOrder
        End Get
    End Property

    ''' <summary>
    ''' Both the field and the direction must be set to override the "VIEWORDER ASC" default; a
    ''' field without a direction is ignored.
    ''' </summary>
    Public ReadOnly Property [CategoryViewOrder] As String
        Get
            Dim _ViewOrder As String = "VIEWORDER ASC"
            If CStr(Me.Settings("CategoryOrderField")) <> "" And Not CStr(Me.Settings("CategoryOrder")) = "" Then
                _ViewOrder = CType(Me.Settings("CategoryOrderField"), String)
                _ViewOrder = _ViewOrder & " " & CType(Me.Settings("CategoryOrder"), String)
            End If

            Return _ViewOrder
        End Get
    End Property

#End Region

End Class
