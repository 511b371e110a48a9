' A user control that lists articles in a DataList when the layout is Table and in a Repeater for
' any other layout, filling each item from a text template whose tokens are replaced per article.
' Display options come from a host-supplied settings hashtable and are mostly re-read on every
' access, with fallbacks. ForceInitPage drives the flow: it records return information in the
' session, works out the current page, asks the assigned data source for the list, sets up the
' pager, binds the visible list and adds header and footer markup once. Each bound item passes
' through BindItem, which picks a template, runs the optional pre-process delegate and the token
' processor, then shows edit and not-approved markers by permission. The current page lives in the
' session and the current category in view state, both keyed by tab and module ids.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RALRORA.Modules.DNNArticle.Components


Public Class ctlArticleListBase
    Inherits DotNetNuke.Framework.UserControlBase

    ''' <summary>
    ''' plBegin and plEnd receive the header and footer literals that ForceInitPage adds around the
    ''' list.
    ''' </summary>
    Protected WithEvents plBegin As System.Web.UI.WebControls.PlaceHolder
    ''' <summary>
    ''' Only one of lstContent and rptContent is visible and bound; myRepeatLayout decides which in
    ''' both Page_Load and ForceInitPage.
    ''' </summary>
    Protected WithEvents lstContent As System.Web.UI.WebControls.DataList
    Protected WithEvents rptContent As System.Web.UI.WebControls.Repeater
    Protected WithEvents plEnd As System.Web.UI.WebControls.PlaceHolder

    Private _CanApprove As Boolean

    ''' <summary>
    ''' The pager also stores this control's tab id, because the TabID property reads and writes it
    ''' here.
    ''' </summary>
    Protected WithEvents MyPageNav As PageNav
    Private _DisplayTemplate As String = ""
    Private Myfilename As String = "ctlArticleListBase.ascx"
    Private _Settings As Hashtable
    Private _ParentModule As DotNetNuke.Entities.Modules.PortalModuleBase
    Private _TabID As Integer
    Private _ModuleID As Integer
    Private _UserID As Integer
    Private _IsEditable As Boolean
    Private _ModulePath As String
    Private _datasource As BaseDataSource
    Private _TopDisplayTemplate As String = ""
    Private _TotalRecord As Integer
    ''' <summary>
    ''' Set as a side effect of assigning CurCatalog, and read by ProcessHeaderFooter and CanEdit.
    ''' </summary>
    Private currcate As CategoryInfo = Nothing
    Private _ViewTemplate As String = ""
    Private _myDateFormat As String = ""
    Private _FirstCanApprove As Boolean = True
    Private Permission As DNNArticlePermission
    Private _CurrentCategory As Integer = Null.NullInteger
    ''' <summary>
    ''' Guards the header and footer literals so they are added only once per control instance, even
    ''' when ForceInitPage runs again after a page change.
    ''' </summary>
    Private _IsAddMarquee As Boolean = False
    ''' <summary>
    ''' Caches permission objects by module id for articles that belong to other modules, so each
    ''' module's permissions are created at most once per instance.
    ''' </summary>
    Private ModulePermissions As New Hashtable

    Private _TokenProcessor As New TokenProcessor()
    ''' <summary>
    ''' Caches resolved home directory URLs by portal id for articles that come from other portals.
    ''' </summary>
    Private HomeDir As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Three-state flag: -1 means not set in code, so the setting decides; 0 and 1 come from the
    ''' ShowEditIcon setter.
    ''' </summary>
    Private _ShowEditIcon As Integer = -1

    Private _myProcessToken As PreProcessToken
    ''' <summary>
    ''' Localized not-approved text, loaded on the first BindItem call and reused for later items.
    ''' </summary>
    Private _strApprove As String = ""
    ''' <summary>
    ''' Set after the first InitPage run; with OptMode on, later InitPage calls skip rebinding.
    ''' </summary>
    Private IsInitPage As Boolean = False


    ''' <summary>
    ''' Optional hook applied to each item's template before token processing; it gets the article,
    ''' the item control and the template, and returns the template to use.
    ''' </summary>
    Public Property MyProcessToken() As PreProcessToken
        Get
            Return _myProcessToken
        End Get
        Set(ByVal Value As PreProcessToken)
            _myProcessToken = Value
        End Set
    End Property

    ''' <summary>
    ''' Both item handlers forward to BindItem with the article, the item container and its
    ''' zero-based index.
    ''' </summary>
    Protected Sub lstContent_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles lstContent.ItemDataBound
        BindItem(CType(e.Item.DataItem, DNNArticleInfo), e.Item, e.Item.ItemIndex)
    End Sub
    Private Sub rptContent_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptContent.ItemDataBound
        BindItem(CType(e.Item.DataItem, DNNArticleInfo), e.Item, e.Item.ItemIndex)
    End Sub
    ''' <summary>
    ''' The item template is expected to contain a PlaceHolder "pl", a HyperLink "lkEdit" and a
    ''' Label "lblNoApproved", because the results of FindControl are used without checks.
    ''' </summary>
    Private Sub BindItem(ByVal obj As DNNArticleInfo, ByVal itemcontrol As System.Web.UI.Control, ByVal itemindex As Integer)
        Dim pl As System.Web.UI.WebControls.PlaceHolder
        pl = CType(itemcontrol.FindControl("pl"), System.Web.UI.WebControls.PlaceHolder)
        ' The resource lookup runs only while the cached text is still empty.
        If _strApprove = "" Then
            _strApprove = Localization.GetString("lblNoApproved.Text", Localization.GetResourceFile(Me, Myfilename))
        End If
        Dim strApproveClass As String = ""

        Dim strT As String
        ' Items whose index is below TopDisplayTemplateNumber use the top template; with a value
        ' of 3, items 0, 1 and 2 get it. The default of -1 leaves every item on DisplayTemplate.
        If itemindex < Me.TopDisplayTemplateNumber Then
            strT = Me.TopDisplayTemplate
        Else
            strT = Me.DisplayTemplate
        End If


        ' The low bit of the zero-based index picks the row class, so index 0 gets "even" and
        ' index 1 gets "odd".
        If (itemindex And 1) = 1 Then  '1,3,5
            strT = strT.Replace("[ODDEVENROW]", "odd")
        Else
            strT = strT.Replace("[ODDEVENROW]", "even")
        End If
        ' The hook runs after the row class is replaced, so it sees a template that already
        ' contains odd or even.
        If (_myProcessToken IsNot Nothing) Then
            strT = _myProcessToken(obj, itemcontrol, strT)
        End If

        ' Articles from another portal need that portal's home directory. It is resolved through
        ' the portal controller on first sight, for example "~/" plus the home directory plus "/",
        ' then taken from HomeDir.
        Dim path As String = PortalSettings.HomeDirectory
        If obj.PortalID <> Me.ParentModule.PortalId Then
            If HomeDir.ContainsKey(obj.PortalID) Then
                path = HomeDir.Item(obj.PortalID)
            Else
                path = ResolveUrl("~/" & (New Portals.PortalController).GetPortal(obj.PortalID).HomeDirectory & "/")
                HomeDir.Add(obj.PortalID, path)
            End If
        End If

        ' The token processor gets the fully prepared template, the view tab, the settings, the
        ' resolved home path and the item's "pl" placeholder, so every template replacement above
        ' has to happen before this call.
        Me._TokenProcessor.ProcessTokens(obj, strT, ViewTab, Settings, path, ParentModule, pl, Me.TabID)
        If ShowEditIcon Then

            Dim bShow As Boolean

            ' Articles of this control's own module use its Permission object and current
            ' category. Articles of other modules use cached per-module permissions, and their
            ' CanEdit is passed Nothing for the category.
            If ModuleID = obj.ModuleId Then
                bShow = CanApprove Or CanEdit(obj.CreatedByUser) Or IsEditable
            Else
                Dim modulePermissionTemp As DNNArticlePermission
                If ModulePermissions(obj.ModuleId) Is Nothing Then
                    modulePermissionTemp = DNNArticlePermissionController.CreateDNNArticlePermission(obj.ModuleId)
                    ModulePermissions.Add(obj.ModuleId, modulePermissionTemp)
                Else
                    modulePermissionTemp = CType(ModulePermissions(obj.ModuleId), DNNArticlePermission)
                End If

                bShow = modulePermissionTemp.CanEdit(obj.CreatedByUser, Nothing) Or modulePermissionTemp.CanApproveArticle Or IsEditable
            End If

            ' The not-approved label appears only on unapproved articles, and also for the
            ' article's author when the author gets no edit link. For example, an author without
            ' edit or approve rights sees the label but no link.
            If (bShow Or obj.CreatedByUser = UserID) And Not obj.IsApproved Then
                Dim lblComming As System.Web.UI.WebControls.Label
                lblComming = CType(itemcontrol.FindControl("lblNoApproved"), System.Web.UI.WebControls.Label)
                lblComming.Text = _strApprove
                lblComming.Visible = True
            End If

            If bShow Then

                Dim lk As System.Web.UI.WebControls.HyperLink
                lk = CType(itemcontrol.FindControl("lkEdit"), System.Web.UI.WebControls.HyperLink)
                ' The edit URL receives the parent module's tab id in two arguments.
                Dim LinkUrl As String = pubModule.GetArticleEditURL(obj.ItemId, obj.ModuleId, ParentModule.TabId, Me.PortalSettings, ParentModule.TabId, False)

                lk.NavigateUrl = LinkUrl
                lk.Visible = True
            End If


        Else
            'lblNoApproved
            Dim lblComming As System.Web.UI.WebControls.Label
            ' With edit icons turned off, both the edit link and the not-approved label are hidden
            ' explicitly, whatever the article's state.
            Dim lk As System.Web.UI.WebControls.HyperLink
            lk = CType(itemcontrol.FindControl("lkEdit"), System.Web.UI.WebControls.HyperLink)
            lk.Visible = False
            lblComming = CType(itemcontrol.FindControl("lblNoApproved"), System.Web.UI.WebControls.Label)
            lblComming.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Saves the pager's page in the session and calls ForceInitPage, which rebinds even when
    ''' OptMode would stop InitPage.
    ''' </summary>
    Private Sub MyPageNav_PageIndexChanged(ByVal BeginItem As Integer, ByVal Number As Integer) Handles MyPageNav.PageIndexChanged
        Me.CurPage = MyPageNav.CurrentPage
        ForceInitPage()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init


    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Table layout uses the DataList with equal column widths: RepeatColumn 3 gives
            ' Int(100 / 3) = 33, so "33%". A RepeatColumn of 0 throws in the conversion, and the
            ' catch below reports it.
            If myRepeatLayout = Web.UI.WebControls.RepeatLayout.Table Then
                lstContent.Visible = True
                rptContent.Visible = False

                Me.lstContent.RepeatColumns = RepeatColumn
                lstContent.RepeatDirection = myRepeatRedirection
                lstContent.RepeatLayout = myRepeatLayout
                Dim width As Integer = CInt(Int(100 / RepeatColumn))
                lstContent.ItemStyle.Width = System.Web.UI.WebControls.Unit.Parse(width.ToString & "%")
                lstContent.ItemStyle.VerticalAlign = System.Web.UI.WebControls.VerticalAlign.Top
            Else
                lstContent.Visible = False
                rptContent.Visible = True

            End If
            ' Registers the list CSS file from the settings and the CSS file next to the display
            ' template. Each path is an empty string when it is not configured or, for the
            ' template CSS, when the file does not exist.
            pubModule.AddCSS(Me.Page, Me.ClientID, CSSPath, ModuleID, ParentModule.PortalId)
            pubModule.AddCSS(Me.Page, Me.ClientID, DisplayTemplateCSSPath, ModuleID, ParentModule.PortalId)

            ' Binding happens during Load, after the layout and the CSS are set up.
            InitPage()
        Catch exc As Exception    'Module failed to load
            ' Load failures go to the platform's module exception handling rather than breaking
            ' the page.
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Public Property DataSource() As BaseDataSource
        Get
            Return _datasource
        End Get
        Set(ByVal Value As BaseDataSource)
            _datasource = Value
        End Set
    End Property

    ''' <summary>
    ''' Never returns Nothing. Without an assigned table, every read returns a new empty Hashtable,
    ''' so entries written to it are lost and every setting falls back to its default.
    ''' </summary>
    Public Property Settings() As Hashtable
        Get
            If _Settings IsNot Nothing Then
                Return _Settings
            Else
                Return New Hashtable
            End If
        End Get
        Set(ByVal Value As Hashtable)
            _Settings = Value
        End Set
    End Property

    ''' <summary>
    ''' False until ModuleID is assigned, because the ModuleID setter is what creates Permission.
    ''' </summary>
    Public ReadOnly Property CanAdd() As Boolean
        Get
            If Me.Permission IsNot Nothing Then
                Return Me.Permission.CanAddArticle
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Approval also needs a user id that is not the platform null value.
    ''' </summary>
    Public ReadOnly Property CanApprove() As Boolean
        Get
            If Me.Permission IsNot Nothing Then
                Return Me.Permission.CanApproveArticle And Not (Null.IsNull(UserID))
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Assigning the module id rebuilds the permission object, so it must be set before any
    ''' permission-dependent property or binding is used.
    ''' </summary>
    Public Property ModuleID() As Integer
        Get
            Return _ModuleID
        End Get
        Set(ByVal Value As Integer)
            _ModuleID = Value
            Permission = DNNArticlePermissionController.CreateDNNArticlePermission(Me.ModuleID)

        End Set
    End Property
    ''' <summary>
    ''' Stored on the pager, so MyPageNav must exist whenever TabID is read or written.
    ''' </summary>
    Public Property TabID() As Integer
        Get
            Return MyPageNav.TabID
        End Get
        Set(ByVal Value As Integer)
            MyPageNav.TabID = Value
        End Set
    End Property
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal Value As Boolean)
            _IsEditable = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero-based page kept in the session under "tabId_moduleId_CurPage", for example
    ''' "55_120_CurPage". It reads _ParentModule directly, not the ParentModule fallback, so without
    ''' an assigned parent the read gives 0 and the write is dropped silently.
    ''' </summary>
    Public Property CurPage() As Integer
        Get
            Try
                If Session(_ParentModule.TabId.ToString & "_" & _ParentModule.ModuleId.ToString & "_CurPage") Is Nothing Then
                    Return 0
                Else
                    Return CInt(Session(_ParentModule.TabId.ToString & "_" & _ParentModule.ModuleId.ToString & "_CurPage"))
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                Session(_ParentModule.TabId.ToString & "_" & _ParentModule.ModuleId.ToString & "_CurPage") = Value
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The category id is kept in view state under "tabId_moduleId_CurCatalog" and reads as the
    ''' null integer when absent. The setter also loads that category into currcate; if loading
    ''' fails, currcate keeps its previous value.
    ''' </summary>
    Public Property CurCatalog() As Integer
        Get
            Try
                If Me.ViewState(_ParentModule.TabId.ToString & "_" & _ParentModule.ModuleId.ToString & "_CurCatalog") Is Nothing Then
                    Return DotNetNuke.Common.Utilities.Null.NullInteger
                Else
                    Return CInt(Me.ViewState(_ParentModule.TabId.ToString & "_" & _ParentModule.ModuleId.ToString & "_CurCatalog"))
                End If
            Catch ex As Exception
                Return DotNetNuke.Common.Utilities.Null.NullInteger
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                Me.ViewState(_ParentModule.TabId.ToString & "_" & _ParentModule.ModuleId.ToString & "_CurCatalog") = Value
                Dim catectrl As New CategoryController
                currcate = catectrl.Get(Me.CurCatalog, ModuleID)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Shows the category unless the setting is present and false.
    ''' </summary>
    Public ReadOnly Property DisplayCategory() As Boolean
        Get
            If Not Null.IsNull(Settings("DisplayCategory")) Then
                Return CType(Settings("DisplayCategory"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' A value set in code overrides the setting. Until then, Settings("ShowEditIcon") decides,
    ''' defaulting to True when it is missing.
    ''' </summary>
    Public Property ShowEditIcon() As Boolean
        Get
            Select Case _ShowEditIcon
                Case -1
                    If Not Null.IsNull(Settings("ShowEditIcon")) Then
                        Return CType(Settings("ShowEditIcon"), Boolean)
                    Else
                        Return True
                    End If
                Case Is = 0
                    Return False
                Case Is = 1
                    Return True
                Case Else
                    Return False
            End Select

        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                _ShowEditIcon = 1
            Else
                _ShowEditIcon = 0
            End If

        End Set
    End Property

    ''' <summary>
    ''' The template is loaded and processed once, then cached with its module placeholder.
    ''' "article[MODULEID]" is replaced on every read, for example "article120" for module 120, so a
    ''' value assigned through the setter also gets the id when it is read.
    ''' </summary>
    Public Property DisplayTemplate() As String
        Get

            If _DisplayTemplate = "" Then
                _DisplayTemplate = pubModule.GetTemplate(Me.Settings, "TemplateTypeSetting", "TemplateFileSetting", "template", Localization.GetString("DefaultDisplayTemplate", pubModule.GetSharedResourceFile), Me.ModulePath & "Templates/", Server)
                _DisplayTemplate = pubModule.ProcessTemplate(_DisplayTemplate)
            End If
            Return _DisplayTemplate.Replace("article[MODULEID]", "article" & ModuleID.ToString)
        End Get
        Set(ByVal Value As String)
            _DisplayTemplate = pubModule.ProcessTemplate(Value)
        End Set
    End Property
    ''' <summary>
    ''' Returns a path only when the file exists on disk: TemplateFileSetting "Default" gives
    ''' ModulePath + "Templates/Default.css". Otherwise the result is an empty string.
    ''' </summary>
    Public ReadOnly Property DisplayTemplateCSSPath() As String
        Get

            Dim curfilename As String = ""
            If CStr(Settings("TemplateFileSetting")) <> "" Then
                curfilename = Me.ModulePath & "Templates/" & CStr(Settings("TemplateFileSetting")) & ".css"
                If System.IO.File.Exists(Me.Server.MapPath(curfilename)) Then
                    Return curfilename
                End If
            End If
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Falls back to DisplayTemplate, which already has the module id filled in, and caches the
    ''' result after the substitution.
    ''' </summary>
    Public ReadOnly Property TopDisplayTemplate() As String
        Get

            If _TopDisplayTemplate = "" Then
                _TopDisplayTemplate = pubModule.GetTemplate(Me.Settings, "TopTemplateTypeSetting", "TopTemplateFileSetting", "TopTemplate", Me.DisplayTemplate, Me.ModulePath & "Templates/", Server)
                _TopDisplayTemplate = pubModule.ProcessTemplate(_TopDisplayTemplate).Replace("article[MODULEID]", "article" & ModuleID.ToString)
            End If
            Return _TopDisplayTemplate
        End Get
    End Property

    ''' <summary>
    ''' Unlike the display templates, the header is rebuilt on every read, so it reflects the
    ''' current category at that moment.
    ''' </summary>
    Public ReadOnly Property HeaderTemplate() As String
        Get
            Dim strHeaderTemplate As String = pubModule.GetTemplate(Me.Settings, "HeaderTemplateTypeSetting", "HeaderTemplateFileSettings", "HeaderTemplate", _
                "", Me.ModulePath & "Templates/ArticleListHeaderTemplate/", Me.Server)

            strHeaderTemplate = ProcessHeaderFooter(strHeaderTemplate)
            Return pubModule.ProcessTemplate(strHeaderTemplate).Replace("article[MODULEID]", "article" & ModuleID.ToString)
        End Get
    End Property
    ''' <summary>
    ''' When a category is selected, the CURRENTCATEGORY block goes through ProcessBlock and the
    ''' category tokens are filled. Otherwise the block goes through ProcessNoBlock, so header and
    ''' footer text can depend on whether a category is selected.
    ''' </summary>
    Private Function ProcessHeaderFooter(ByVal temp As String) As String
        If currcate IsNot Nothing Then

            temp = pubModule.ProcessBlock("CURRENTCATEGORY", temp)
            Dim token As New CategoryTokenProcessor(currcate, _
                    Me.Settings, PortalSettings.HomeDirectory)
            temp = token.ProcessToken(temp)
        Else
            temp = pubModule.ProcessNoBlock("CURRENTCATEGORY", temp)
        End If

        Return temp

    End Function

    ''' <summary>
    ''' Built exactly like HeaderTemplate, from its own settings keys and folder, and also rebuilt
    ''' on every read.
    ''' </summary>
    Public ReadOnly Property FooterTemplate() As String
        Get
            Dim strFooterTemplate As String = pubModule.GetTemplate(Me.Settings, "FooterTemplateTypeSetting", "FooterTemplateFileSetting", "FooterTemplate", _
                "", Me.ModulePath & "Templates/ArticleListFooterTemplate/", Me.Server)
            strFooterTemplate = ProcessHeaderFooter(strFooterTemplate)
            Return pubModule.ProcessTemplate(strFooterTemplate).Replace("article[MODULEID]", "article" & ModuleID.ToString)
        End Get

    End Property
    ''' <summary>
    ''' Falls back to DisplayTemplate and is cached after processing and module id substitution.
    ''' </summary>
    Public ReadOnly Property ViewTemplate() As String
        Get
            If _ViewTemplate = "" Then
                _ViewTemplate = pubModule.GetTemplate(Me.Settings, "ViewTemplateTypeSetting", "ViewTemplateFileSetting", "ViewTemplate", Me.DisplayTemplate, Me.ModulePath & "Templates/", Server)
                _ViewTemplate = pubModule.ProcessTemplate(_ViewTemplate).Replace("article[MODULEID]", "article" & ModuleID.ToString)
            End If
            Return _ViewTemplate
        End Get
    End Property

    ''' <summary>
    ''' Defaults to "dd/MM/yyyy" when the setting is missing. An empty setting leaves the cache
    ''' empty, so the setting is read again next time.
    ''' </summary>
    Public ReadOnly Property myDateFormat() As String
        Get
            If _myDateFormat = "" Then
                If Me.Settings("DateFormat") IsNot Nothing Then
                    _myDateFormat = CType(Me.Settings("DateFormat"), String)
                Else
                    _myDateFormat = "dd/MM/yyyy"
                End If
            End If
            Return _myDateFormat
        End Get
    End Property
    ''' <summary>
    ''' A value stored in view state wins. Otherwise the order is built from settings: with
    ''' FeaturedFirst true, OrderField "CreatedDate" and Order "desc", it gives " featured desc
    ''' ,CreatedDate desc"; with no OrderField, it gives " ViewOrder Desc ". Its key uses the TabID
    ''' and ModuleID properties, not the parent module.
    ''' </summary>
    Public Property ViewOrder() As String
        Get

            If Me.ViewState(TabID.ToString & "_" & ModuleID.ToString & "vieworder") IsNot Nothing Then
                Return CType(Me.ViewState(TabID.ToString & "_" & ModuleID.ToString & "vieworder"), String)
            Else
                Dim orderfield As String = ""
                Dim firstFeatured As String
                If Not (Me.Settings("FeaturedFirst") Is Nothing) Then
                    If CType(Me.Settings("FeaturedFirst"), Boolean) Then
                        firstFeatured = " featured desc "
                    Else
                        firstFeatured = ""
                    End If
                Else
                    firstFeatured = ""
                End If
                orderfield = " ViewOrder Desc "

                If Not (Me.Settings("OrderField") Is Nothing) Then


                    orderfield = CType(Me.Settings("OrderField"), String)
                    If Not (Me.Settings("Order") Is Nothing) Then
                        orderfield = orderfield & " " & CType(Me.Settings("Order"), String)
                    End If

                End If
                If firstFeatured <> "" Then
                    orderfield = firstFeatured & "," & orderfield
                End If
                Return orderfield
            End If
        End Get
        Set(ByVal Value As String)
            Me.ViewState(TabID.ToString & "_" & ModuleID.ToString & "vieworder") = Value
        End Set
    End Property

    ''' <summary>
    ''' Tab used for article links, taken from the ViewTab setting and falling back to this
    ''' control's tab.
    ''' </summary>
    Public ReadOnly Property ViewTab() As Integer
        Get
            If Not (Me.Settings("ViewTab") Is Nothing) Then
                Return CType(Me.Settings("ViewTab"), Integer)
            Else
                Return TabID
            End If
        End Get
    End Property
    ''' <summary>
    ''' The getter always resolves the fixed desktop module folder; a value assigned through the
    ''' setter is stored in _ModulePath but is never returned.
    ''' </summary>
    Public Property ModulePath() As String
        Get
            Return Me.ResolveUrl("~/desktopmodules/dnnarticle/")
        End Get
        Set(ByVal Value As String)
            _ModulePath = Value
        End Set
    End Property
    ''' <summary>
    ''' Without an assigned parent, each read looks it up again through pubModule.GetParentModule;
    ''' the result is not cached.
    ''' </summary>
    Public Property ParentModule() As DotNetNuke.Entities.Modules.PortalModuleBase
        Get
            If _ParentModule IsNot Nothing Then
                Return _ParentModule
            Else
                Return pubModule.GetParentModule(Me)
            End If

        End Get
        Set(ByVal Value As DotNetNuke.Entities.Modules.PortalModuleBase)
            _ParentModule = Value
        End Set
    End Property


    ''' <summary>
    ''' These setting readers share one pattern: a missing or empty value gives the default, and any
    ''' other value is converted, which throws if it does not convert.
    ''' </summary>
    Public ReadOnly Property ShowALL() As Boolean
        Get
            If Not Settings("ShowAll") Is Nothing Then
                If CStr(Settings("ShowAll")) <> "" Then
                    Return CType(Settings("ShowAll"), Boolean)
                End If
            End If
            Return False
        End Get
    End Property
    Public ReadOnly Property ShowArticleType() As DisplayType
        Get
            If Not Settings("ShowArticleType") Is Nothing Then
                If CStr(Settings("ShowArticleType")) <> "" Then
                    Return CType(Settings("ShowArticleType"), DisplayType)
                End If
            End If
            Return DisplayType.ActivedOnly
        End Get
    End Property
    Public ReadOnly Property ShowALLArticles() As Boolean
        Get
            If Not Settings("ShowALLArticles") Is Nothing Then
                If CStr(Settings("ShowALLArticles")) <> "" Then
                    Return CType(Settings("ShowALLArticles"), Boolean)
                End If
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' -1 stands for no limit having been configured.
    ''' </summary>
    Public ReadOnly Property TopNumber() As Integer
        Get
            Dim tempNumber As Integer = -1
            If Not Settings("TopNumber") Is Nothing Then
                If CStr(Settings("TopNumber")) <> "" Then
                    tempNumber = CType(Settings("TopNumber"), Integer)
                End If
            End If
            Return tempNumber
        End Get
    End Property
    ''' <summary>
    ''' The default of -1 means no item index is below it, so the top template is never used.
    ''' </summary>
    Public ReadOnly Property TopDisplayTemplateNumber() As Integer
        Get
            Dim tempNumber As Integer = -1
            If Not Settings("TopDisplayTemplateNumber") Is Nothing Then
                If CStr(Settings("TopDisplayTemplateNumber")) <> "" Then
                    tempNumber = CType(Settings("TopDisplayTemplateNumber"), Integer)
                End If
            End If
            Return tempNumber
        End Get
    End Property
    ''' <summary>
    ''' The default of one column gives a single item per row at 100% width.
    ''' </summary>
    Public ReadOnly Property RepeatColumn() As Integer
        Get
            Dim tempNumber As Integer = 1
            If Not Settings("RepeatColumn") Is Nothing Then
                If CStr(Settings("RepeatColumn")) <> "" Then
                    tempNumber = CType(Settings("RepeatColumn"), Integer)
                End If
            End If
            Return tempNumber
        End Get
    End Property
    Public ReadOnly Property myRepeatRedirection() As RepeatDirection
        Get
            Dim DirectionType As RepeatDirection = RepeatDirection.Horizontal
            If Not Settings("RepeatDirection") Is Nothing Then
                If CStr(Settings("RepeatDirection")) <> "" Then
                    DirectionType = CType(Settings("RepeatDirection"), RepeatDirection)
                End If
            End If
            Return DirectionType
        End Get
    End Property
    Public ReadOnly Property CheckPermission() As Boolean
        Get
            Dim tempNumber As Boolean = False
            If Not Settings("CheckPermission") Is Nothing Then
                If CStr(Settings("CheckPermission")) <> "" Then
                    tempNumber = CType(Settings("CheckPermission"), Boolean)
                End If
            End If
            Return tempNumber
        End Get
    End Property

    Public ReadOnly Property myRepeatLayout() As RepeatLayout
        Get
            Dim DirectionType As RepeatLayout = RepeatLayout.Table

            If Not Settings("RepeatLayout") Is Nothing Then
                If CStr(Settings("RepeatLayout")) <> "" Then
                    DirectionType = CType(Settings("RepeatLayout"), RepeatLayout)
                End If

            End If
            Return DirectionType
        End Get
    End Property
    ''' <summary>
    ''' Navtype 2 makes ForceInitPage take the page from the CurrentPage request value instead of
    ''' the session.
    ''' </summary>
    Public ReadOnly Property Navtype() As Integer
        Get
            Dim tempNumber As Integer = 0
            If Not Settings("Navtype") Is Nothing Then
                If CStr(Settings("Navtype")) <> "" Then
                    tempNumber = CType(Settings("Navtype"), Integer)
                End If
            End If
            Return tempNumber
        End Get
    End Property

    ''' <summary>
    ''' Checks edit rights for the given author against the current category, and always fails
    ''' without a permission object or with a null user id.
    ''' </summary>
    Protected Function CanEdit(ByVal uid As Integer) As Boolean
        If Permission IsNot Nothing Then
            Return Permission.CanEdit(uid, currcate) And Not (Null.IsNull(UserID))
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The data source receives this control itself, so it can read its settings and paging
    ''' properties. Without a data source, the list is empty.
    ''' </summary>
    Private Function GetDNNList() As List(Of DNNArticleInfo)
        If DataSource IsNot Nothing Then
            Return DataSource.GetDataSource(Me)
        Else
            Return New List(Of DNNArticleInfo)
        End If

    End Function

    ''' <summary>
    ''' The first call always binds. Later calls bind again only when OptMode is off, so with
    ''' OptMode on, Page_Load binds at most once per instance unless ForceInitPage is called
    ''' directly.
    ''' </summary>
    Public Sub InitPage()
        If Not IsInitPage Or Not OptMode Then
            ForceInitPage()
            IsInitPage = True

        End If
    End Sub
    ''' <summary>
    ''' CStr of a missing entry is an empty string, so an absent setting means False.
    ''' </summary>
    Private ReadOnly Property OptMode() As Boolean
        Get
            If CStr(Settings("OptMode")) <> "" Then
                Return CType(Settings("OptMode"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' The return tab and query string go into the session before binding, for pages reached from
    ''' this list.
    ''' </summary>
    Public Sub ForceInitPage()
        If ParentModule IsNot Nothing Then
            Session("DNNArticleReturnTab") = ParentModule.TabId
            Session("DNNArticleReturnQueryString") = ParentModule.Request.QueryString
        End If
        MyPageNav.Navtype = Me.Navtype

        ' In nav type 2 the page comes from the query string, which is 1-based. CurrentPage=3
        ' gives CurPage 2. A missing, non-numeric or non-positive value gives the first page.
        If Me.Navtype = 2 Then
            Dim reqPage As Integer
            If Integer.TryParse(Request("CurrentPage"), reqPage) AndAlso reqPage > 0 Then
                Me.CurPage = reqPage - 1
            Else
                Me.CurPage = 0
            End If
        End If
        ' The list is fetched before TotalRecord is read for the paging checks below.
        Dim mylist As List(Of DNNArticleInfo) = GetDNNList()

        ' The pager is hidden when one page holds everything: PageSize 10 with TotalRecord 10
        ' hides it and resets CurPage to 0. Turning paging off makes PageSize 100000, which takes
        ' this branch.
        If Me.PageSize >= TotalRecord Then
            MyPageNav.Visible = False
            CurPage = 0
        Else
            ' With PageSize 10 and TotalRecord 25, CurPage 3 gives 30 > 25 and resets to 0. The
            ' equal case (CurPage 2 with 20 records) is already reset by the TotalRecord setter.
            If Me.CurPage * Me.PageSize > TotalRecord Then
                CurPage = 0
            End If
            MyPageNav.Visible = True
            MyPageNav.PageSize = Me.PageSize
            MyPageNav.TotalNumber = TotalRecord
            MyPageNav.RefreshPageWithoutEvent(CurPage)
        End If

        ' Binding the visible list raises ItemDataBound, which runs BindItem for each article.
        If myRepeatLayout = Web.UI.WebControls.RepeatLayout.Table Then
            lstContent.DataSource = mylist
            lstContent.DataBind()
        Else
            rptContent.DataSource = mylist
            rptContent.DataBind()
        End If

        ' Header and footer are added only when both the begin and the end strings are non-empty.
        ' The flag is set either way, so they are never re-evaluated for this instance.
        If Not _IsAddMarquee Then
            Dim strbegin As String = pubModule.ShowRollBegin(Me.Settings) & Me.HeaderTemplate
            Dim strEnd As String = Me.FooterTemplate & pubModule.ShowRollEnd(Me.Settings)
            If strbegin <> "" And strEnd <> "" Then
                Dim literal1 As New LiteralControl
                literal1.Text = strbegin
                plBegin.Controls.Add(literal1)

                Dim literal2 As New LiteralControl
                literal2.Text = strEnd
                plEnd.Controls.Add(literal2)
            End If

            _IsAddMarquee = True
        End If


    End Sub
    ''' <summary>
    ''' Paging is on unless EnablePage is false, which returns 100000 so that all records fit on one
    ''' page. The default page size is 10.
    ''' </summary>
    Public ReadOnly Property PageSize() As Integer
        Get
            Dim EnablePage As Boolean = True
            If CStr(Settings("EnablePage")) <> "" Then
                EnablePage = CType(Settings("EnablePage"), Boolean)
            End If
            If EnablePage = False Then
                Return 100000
            Else
                If Not (Settings("PageSize") Is Nothing) Then
                    If CStr(Settings("PageSize")) <> "" Then
                        Return Convert.ToInt32(Settings("PageSize"))
                    End If
                End If
                Return 10
            End If
        End Get
    End Property
    ''' <summary>
    ''' Assigning the total resets the page when the current page's first item falls past the end.
    ''' With PageSize 10 and CurPage 2, the first item is number 21, so a total of 20 resets CurPage
    ''' to 0.
    ''' </summary>
    Public Property TotalRecord() As Integer
        Get
            Return _TotalRecord
        End Get
        Set(ByVal Value As Integer)
            _TotalRecord = Value
            If _TotalRecord < Me.PageSize * Me.CurPage + 1 Then
                Me.CurPage = 0
            End If

        End Set
    End Property
    ''' <summary>
    ''' Unlike DisplayTemplateCSSPath, this path is built from the ArticleListCSSFile setting under
    ''' TemplateCSS without checking that the file exists.
    ''' </summary>
    Private ReadOnly Property CSSPath() As String
        Get
            Dim curfilename As String = ""
            If Not Settings("ArticleListCSSFile") Is Nothing Then
                If CStr(Settings("ArticleListCSSFile")) <> "" Then
                    curfilename = Me.ModulePath & "TemplateCSS/" & CStr(Settings("ArticleListCSSFile"))
                End If
            End If
            Return curfilename
        End Get
    End Property

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

    End Sub

End Class
