' Base class for scrollable article-list controls. On PreRender it registers the jQuery and
' scroller scripts once per page. It keeps its own jQuery copy in PFPu.jQ and hands the global
' jQuery back to whatever was loaded before. It then works out how many items fit in the visible
' area and registers a start script for each module. The computed sizes are put in public
' properties that the inheriting .ascx markup reads while rendering.
Imports System.Web.UI.WebControls
Imports System.Xml.XPath.XPathNavigator
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web.HttpUtility
Public MustInherit Class ArticleListBaseScrollable
    Inherits ArticleListBase
    'These Properties Are used to pass data to the Inheriting .ascx pages

    Private _ScrollableWidth As Integer

    Public Property ScrollableWidth() As Integer
        Set(ByVal Value As Integer)
            _ScrollableWidth = Value
        End Set
        Get
            Return _ScrollableWidth
        End Get
    End Property
    Private _ItemWidth As Double

    Public Property ItemWidth() As Double
        Set(ByVal Value As Double)
            _ItemWidth = Value
        End Set
        Get
            Return _ItemWidth
        End Get
    End Property
    Private _ScrollableHeight As Integer

    Public Property ScrollableHeight() As Integer
        Set(ByVal Value As Integer)
            _ScrollableHeight = Value
        End Set
        Get
            Return _ScrollableHeight
        End Get
    End Property
    Private _ItemHeight As Double

    Public Property ItemHeight() As Double
        Set(ByVal Value As Double)
            _ItemHeight = Value
        End Set
        Get
            Return _ItemHeight
        End Get
    End Property
    Private _ViewableWidth As Double

    Public Property ViewableWidth() As Double
        Set(ByVal Value As Double)
            _ViewableWidth = Value
        End Set
        Get
            Return _ViewableWidth
        End Get
    End Property
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        If Not Page.ClientScript.IsClientScriptBlockRegistered("jQueryNoConflictPFPu1") Then

            ' Saves any jQuery already on the page into tempPFPu before this module's jQuery
            ' include replaces the global.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictPFPu1", "var tempPFPu = {}; if(typeof jQuery != 'undefined'){tempPFPu.jQ=jQuery;}", True)

            Page.ClientScript.RegisterClientScriptInclude("jqueryPFPu", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery-1.3.2.min.js"))
            Page.ClientScript.RegisterClientScriptInclude("jqueryscrollPFPu", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery.scrollable.js"))
            Page.ClientScript.RegisterClientScriptInclude("modalPFPu", ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/scripts/modal.js"))
            Page.ClientScript.RegisterClientScriptInclude("imageResize", ResolveUrl(Common.PathToResources & "scripts/slideshow/imageResize.js"))
            ' Gives this module's jQuery to PFPu.jQ with noConflict(true), then sets the global
            ' jQuery back to the saved copy, so other scripts on the page keep their own version.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictPFPu2", "if(typeof tempPFPu.jQ == 'undefined'){tempPFPu.jQ=jQuery.noConflict();} var PFPu = {}; PFPu.jQ =jQuery.noConflict(true); jQuery = tempPFPu.jQ;", True)


        End If
        ' BindData runs on every request: the start script and the sizes are not kept over a postback.
        BindData()
    End Sub
    Private Sub BindData()
        Dim sInitScipt As String
        Dim iSizeRight As Integer = 0
        Dim sOrientation As String = ""

        ' Orientation comes from the control's name: vertical lists divide height by item height,
        ' and all others divide width by item width. For example, width 600 with item width 150
        ' gives a size of 4.
        If ControlName.ToLower.Contains("vertical") Then
            sOrientation = "vertical:true,"
            iSizeRight = Math.Floor(settingScrollableHeight / settingScrollableItemHeight)

        Else
            iSizeRight = Math.Floor(settingScrollableWidth / settingScrollableItemWidth)
        End If


        sInitScipt = "PFPu.jQ('#mainscroll" & ModuleId.ToString() & "').scrollable({ " & sOrientation & _
            "size: {{size}} }).circular().mousewheel();"

        ' The visible count is never larger than the articles loaded. For example, 3 articles with
        ' room for 4 gives a size of 3.
        If iSizeRight > ArticlesLoaded Then
            iSizeRight = ArticlesLoaded
        End If

        sInitScipt = sInitScipt.Replace("{{size}}", iSizeRight)

        ' The track is as wide as all articles plus two more views' worth of items. For example, 3
        ' articles, size 3 and item width 150 give (3 + 6) * 150 = 1350.
        ScrollableWidth = (ArticlesLoaded + 2 * iSizeRight) * settingScrollableItemWidth
        ItemWidth = settingScrollableItemWidth
        ScrollableHeight = settingScrollableHeight
        ItemHeight = settingScrollableItemHeight
        ViewableWidth = settingScrollableWidth


        ' The key includes ModuleId, so each module instance on a page registers its own script
        ' targeting its own #mainscroll element.
        Page.ClientScript.RegisterStartupScript(Page.GetType(), "jQueryScrollablePFPu" & ModuleId.ToString, sInitScipt, True)

    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

        Catch exc As Exception
            'Module failed to load
            DotNetNuke.Services.Exceptions.ProcessModuleLoadException("Error Loading the Article List:", Me, exc, True)

        End Try


    End Sub


End Class
