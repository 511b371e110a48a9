''' <summary>
''' Base for builders that read a module's settings, fetch a list of articles and render it as HTML.
''' The constructor copies the client module's settings, fills a SearchCondition, and stores the
''' matching articles in colSlider. The SearchCondition covers either one selected module plus its
''' categories or a list of selected modules. In random mode it fetches up to 500 articles and then
''' picks a random subset. Subclasses implement Build, with GetContent (a token-processed template
''' for one article) and ReadFromTextFile available as helpers. Every settings property reads the
''' Settings field, so that field must be assigned before any of them are used.
''' </summary>
Public MustInherit Class ArticleListBuilder
    ''' <summary>
    ''' Articles fetched once in the constructor; it is already filled by the time Build runs.
    ''' </summary>
    Protected colSlider As List(Of DNNArticleInfo)
    Protected ctl As DNNArticleController
    Protected ctlToken As TokenProcessor
    Protected _ClientModule As DotNetNuke.Entities.Modules.PortalModuleBase
    Protected Settings As Hashtable
    Protected ModuleID As String

    Public MustOverride Function Build() As String

    ''' <summary>
    ''' Settings and ModuleID are assigned first because every property called below, such as
    ''' MultiModules and TopNumber, reads Settings.
    ''' </summary>
    Public Sub New(ByVal ClientModule As DotNetNuke.Entities.Modules.PortalModuleBase)
        _ClientModule = ClientModule
        Settings = _ClientModule.Settings
        ModuleID = _ClientModule.ModuleId.ToString
        ctl = New DNNArticleController
        ctlToken = New TokenProcessor
        Dim sCondition As New SearchCondition
        ' Comma-separated category IDs from the AndCategory setting; they are added only in
        ' single-module mode.
        Dim folderlist As String = CStr(Settings("AndCategory"))

        Dim PMods As String

        Dim sCategories As String
        Dim categorylist() As String
        Dim categorylistvalue As String
        ' Single-module mode needs MultiModules off and a SelectedModule setting; an unset
        ' SelectedModule returns the null integer and falls through to the multi-module branch.
        If MultiModules = False And (Not DotNetNuke.Common.Utilities.Null.IsNull(SelectedModule)) Then
            PMods = SelectedModule.ToString()
            If (SelectedCategory = "-1") Then
                sCategories = "" ' Aim to display all categories selected, Temp setting "-1"
            Else
                sCategories = SelectedCategory
            End If
            ' For example, SelectedCategory "5" and AndCategory "7,,9" give categories 5, 7 and 9,
            ' while SelectedCategory "-1" leaves only 7 and 9.
            If sCategories <> "" Then
                sCondition.categories.Add(sCategories)
            End If
            If folderlist <> "" Then
                ' RemoveEmptyEntries drops the blank between doubled commas, so "7,,9" yields only
                ' "7" and "9".
                categorylist = folderlist.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                For Each categorylistvalue In categorylist
                    If (categorylistvalue <> "") Then
                        sCondition.categories.Add(categorylistvalue)
                    End If
                Next
            End If
        Else
            ' Multi-module mode passes the SelectedModules string as is and adds no category
            ' filter.
            PMods = SelectedModules
            sCategories = ""


        End If

        ' No search text, no author and no date range, so only portal, modules, categories,
        ' recency and the featured filter narrow the query.
        sCondition.SearchKey = ""
        sCondition.portalid = SelectedPortalID
        sCondition.modules = PMods
        ' Only articles that are both active and approved are returned.
        sCondition.activeType = DisplayType.ActivedOnly

        sCondition.ApprovedType = ApprovedDisplayType.ApprovedOnly


        sCondition.recent = Recent
        sCondition.featuredType = FeaturedType
        sCondition.CreatedByUserID = -1
        sCondition.BeginDate = DotNetNuke.Common.Utilities.Null.NullDate
        sCondition.EndDate = DotNetNuke.Common.Utilities.Null.NullDate

        ' In random mode the pool is capped at 500 articles in ViewOrder, and GetRandomList then
        ' keeps TopNumber of them; with TopNumber 10, ten are chosen from at most 500.
        If DisplayRandom = False Then
            colSlider = ctl.GetTopArticlesBySQL(sCondition, ViewOrder, TopNumber, ClientModule.UserId, CheckPermission)
        Else
            colSlider = ctl.GetTopArticlesBySQL(sCondition, ViewOrder, 500, ClientModule.UserId, CheckPermission)
            colSlider = ctl.GetRandomList(colSlider, TopNumber)
        End If
    End Sub
    ''' <summary>
    ''' Maps the virtual path to a physical file and returns its whole text, or an empty string if
    ''' the file does not exist.
    ''' </summary>
    Function ReadFromTextFile(ByVal filename As String) As String
        Dim rtn As String = ""
        If IO.File.Exists(_ClientModule.Server.MapPath(filename)) Then
            Dim objStreamReader As IO.StreamReader
            objStreamReader = IO.File.OpenText(_ClientModule.Server.MapPath(filename))
            rtn = objStreamReader.ReadToEnd()
            objStreamReader.Close()
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' The local ModuleID hides the String field and holds pubModule.GetSelectedTab's result for
    ''' the article's module; it is then compared with ViewTab.
    ''' </summary>
    Protected Function GetContent(ByVal obj As DNNArticleInfo, ByVal DisplayTemplate As String) As String
        Dim ModuleID As Integer = pubModule.GetSelectedTab(obj.ModuleId)
        DisplayTemplate = pubModule.ProcessTemplate(DisplayTemplate)
        Dim PortalRoot As String
        PortalRoot = _ClientModule.PortalSettings.HomeDirectory
        ' Rewrites the portal segment for articles from another portal; with HomeDirectory
        ' "Portals/0/" and article portal 3, PortalRoot becomes "Portals/3/".
        If obj.PortalID <> _ClientModule.PortalId Then
            PortalRoot = _ClientModule.PortalSettings.HomeDirectory.Replace("/" & _ClientModule.PortalId.ToString & "/", "/" & obj.PortalID.ToString & "/")
        End If
        ' ViewTab is null only when the ViewTab setting itself holds the null integer, because an
        ' unset setting falls back to the current tab.
        If ModuleID = ViewTab Or DotNetNuke.Common.Utilities.Null.IsNull(ViewTab) Then

            ' When the tabs match, the article's own tab and True are passed; otherwise ViewTab
            ' and False are passed. The token output is HTML-decoded in both cases.
            Return System.Web.HttpUtility.HtmlDecode(ctlToken.ProcessTokens(obj, DisplayTemplate, ModuleID, Settings, PortalRoot, _ClientModule.TabId, True, pubModule.GetDateFormat(SelectedModule)))
        Else
            Return System.Web.HttpUtility.HtmlDecode(ctlToken.ProcessTokens(obj, DisplayTemplate, ViewTab, Settings, PortalRoot, _ClientModule.TabId, False, pubModule.GetDateFormat(SelectedModule)))
        End If
    End Function
    ''' <summary>
    ''' When the setting is missing or empty the result is False; any other value goes through
    ''' CType, and text that is not a Boolean throws.
    ''' </summary>
    Public ReadOnly Property DisplayRandom() As Boolean
        Get
            If Not Settings("DisplayRandom") Is Nothing AndAlso CStr(Settings("DisplayRandom")) <> "" Then
                Return CType(Settings("DisplayRandom"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Builds ORDER BY text. With no settings it gives " FEATURED DESC , CREATEDDATE DESC". With
    ''' OrderField "Title" and Order "asc" it gives " FEATURED DESC , TITLE  ASC ". Order is used
    ''' only when OrderField is present.
    ''' </summary>
    Public ReadOnly Property ViewOrder() As String
        Get
            Dim strViewOrder As String
            Dim featuredorder As String
            ' An absent FeaturedFirst setting still puts featured articles first; only an explicit
            ' False removes that.
            If Settings("FeaturedFirst") IsNot Nothing Then
                If CType(Settings("FeaturedFirst"), Boolean) Then
                    featuredorder = " featured desc "
                Else
                    featuredorder = ""
                End If
            Else
                featuredorder = " featured desc "
            End If
            strViewOrder = " CreatedDate Desc"
            If Not Settings("OrderField") Is Nothing Then
                strViewOrder = " " & CStr(Settings("OrderField")) & " "
                If Not Settings("Order") Is Nothing Then
                    strViewOrder &= " " & CStr(Settings("Order")) & " "
                End If
            End If
            If featuredorder <> "" Then
                strViewOrder = featuredorder & "," & strViewOrder
            End If
            Return strViewOrder.ToUpper()
        End Get
    End Property

    ''' <summary>
    ''' Returns the null integer when SelectedTab is missing or empty.
    ''' </summary>
    Public ReadOnly Property SelectedTabID() As Integer
        Get
            Dim iTabID As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
            If Not Settings("SelectedTab") Is Nothing AndAlso CStr(Settings("SelectedTab")) <> "" Then
                iTabID = CType(Settings("SelectedTab"), Integer)
            End If
            Return iTabID
        End Get
    End Property
    ''' <summary>
    ''' Returns the null integer when unset, which the constructor treats as no single module being
    ''' chosen.
    ''' </summary>
    Public ReadOnly Property SelectedModule() As Integer
        Get
            Dim iModuleID As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
            If Not Settings("SelectedModule") Is Nothing AndAlso CStr(Settings("SelectedModule")) <> "" Then

                iModuleID = CType(Settings("SelectedModule"), Integer)

            End If
            Return iModuleID
        End Get
    End Property
    ''' <summary>
    ''' Defaults to 10 articles when TopNumber is missing or empty.
    ''' </summary>
    Public ReadOnly Property TopNumber() As Integer
        Get
            Dim iNum As Integer = 10
            If Not Settings("TopNumber") Is Nothing AndAlso CStr(Settings("TopNumber")) <> "" Then
                iNum = CType(Settings("TopNumber"), Integer)
            End If
            Return iNum
        End Get
    End Property

    ''' <summary>
    ''' Defaults to the client module's current tab, so articles link to the page showing the list
    ''' unless another tab is configured.
    ''' </summary>
    Public ReadOnly Property ViewTab() As Integer
        Get
            Dim iViewTab As Integer

            If Not Settings("ViewTab") Is Nothing AndAlso CStr(Settings("ViewTab")) <> "" Then
                iViewTab = CType(Settings("ViewTab"), Integer)
            Else
                iViewTab = _ClientModule.TabId
            End If
            Return iViewTab
        End Get
    End Property


    ''' <summary>
    ''' Empty when unset; the value "-1" is treated by the constructor as all categories.
    ''' </summary>
    Public ReadOnly Property SelectedCategory() As String
        Get
            If Not Settings("SelectedCategory") Is Nothing AndAlso CStr(Settings("SelectedCategory")) <> "" Then
                Return CType(Settings("SelectedCategory"), String)
            Else
                Return ""
            End If
        End Get
    End Property


    ''' <summary>
    ''' Falls back to the client module's portal when SelectedPortal is missing, empty, or converts
    ''' to the null integer.
    ''' </summary>
    Protected ReadOnly Property SelectedPortalID() As Integer
        Get
            If Not Settings("SelectedPortal") Is Nothing AndAlso CStr(Settings("SelectedPortal")) <> "" AndAlso Not DotNetNuke.Common.Utilities.Null.IsNull(CType(Settings("SelectedPortal"), Integer)) Then
                Return CType(Settings("SelectedPortal"), Integer)
            Else
                Return _ClientModule.PortalId
            End If
        End Get
    End Property

    Protected ReadOnly Property MultiModules() As Boolean
        Get
            If Not Settings("MultiModules") Is Nothing AndAlso CStr(Settings("MultiModules")) <> "" Then
                Return CType(Settings("MultiModules"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property

    Protected ReadOnly Property SelectedModules() As String
        Get
            If Not Settings("SelectedModules") Is Nothing AndAlso CStr(Settings("SelectedModules")) <> "" Then
                Return CType(Settings("SelectedModules"), String)
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Defaults to -1 and is passed unchanged into the search condition's recent field.
    ''' </summary>
    Public ReadOnly Property Recent() As Integer
        Get
            Dim Temp As Integer = -1
            If (Not Settings("Recent") Is Nothing) AndAlso (CStr(Settings("Recent"))) <> "" Then
                Temp = CType(Settings("Recent"), Integer)
            End If
            Return Temp
        End Get
    End Property
    Protected ReadOnly Property FeaturedOnly() As Boolean
        Get
            If Not Settings("FeaturedOnly") Is Nothing AndAlso CStr(Settings("FeaturedOnly")) <> "" Then
                Return CType(Settings("FeaturedOnly"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' An explicit FeaturedDisplayType setting, read as an integer, takes priority. Only when it is
    ''' absent does FeaturedOnly choose between FeatruedOnly and All.
    ''' </summary>
    Protected ReadOnly Property FeaturedType() As FeaturedDisplayType
        Get
            If Not Settings("FeaturedDisplayType") Is Nothing Then
                Return CType(CType(Settings("FeaturedDisplayType"), Integer), FeaturedDisplayType)
            Else
                If FeaturedOnly = True Then
                    Return FeaturedDisplayType.FeatruedOnly
                Else
                    Return FeaturedDisplayType.All
                End If
            End If
        End Get
    End Property


    ''' <summary>
    ''' Defaults to False; passed with the current user ID to GetTopArticlesBySQL.
    ''' </summary>
    Protected ReadOnly Property CheckPermission() As Boolean
        Get
            If Not Settings("CheckPermission") Is Nothing AndAlso CStr(Settings("CheckPermission")) <> "" Then
                Return CType(Settings("CheckPermission"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property

End Class
