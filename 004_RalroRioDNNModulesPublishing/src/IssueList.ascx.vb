' Shows one issue in a repeater and renders its cover story through a loaded article-list
' template. FillIssueObject picks the issue, either the one named by the IssueID request parameter
' or the first one GetApprovedIssues returns for the portal, the current time and culture, and
' keeps it in ViewState; Page_Load then binds the repeater or hides it when nothing was found. For
' each bound item, ItemDataBound loads the cover-story article, chooses a template file from
' module or global settings, and adds the loaded control to the item's cover-story panel.
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RalroRio.DNN.Modules.Publishing.DAL

Public MustInherit Class IssueListBase
    Inherits Entities.Modules.PortalModuleBase

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            FillIssueObject()
            If IssueList IsNot Nothing Then
                If IssueList.Count > 0 Then
                    IssuePreview_Repeater.DataSource = IssueList
                    IssuePreview_Repeater.DataBind()
                Else
                    IssuePreview_Repeater.Visible = False
                End If
            Else
                IssuePreview_Repeater.Visible = False
            End If
        Catch exc As Exception
            ' Any exception from filling or binding, including those raised in ItemDataBound
            ' during DataBind, goes to the platform's module-load exception handler instead of
            ' propagating to the page.
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub IssuePreview_Repeater_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.Header Then
            Exit Sub
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim obj As DAL.InfoIssue = CType(e.Item.DataItem, DAL.InfoIssue)
            Dim coverStory As DAL.InfoArticle = Nothing
            ' IDs of 0 or less mean no cover story; coverStory stays Nothing and the panel block
            ' below is skipped.
            If obj.CoverStoryArticleID > 0 Then
                coverStory = (New DAL.ControllerArticle).GetArticle(obj.CoverStoryArticleID, False, PortalId)
            End If
            If e.Item.FindControl("pnl_CoverStory") IsNot Nothing And coverStory IsNot Nothing Then
                Dim StrongStartControl = CType(e.Item.FindControl("pnl_CoverStory"), Panel)
                Dim strControlToLoad As String = ""
                Dim cGSet As New ControllerGlobalSettings()

                Dim globalSettingName As String = ""
                ' A TypeOfIssueList setting equal to the Grid enum name picks the grid setting
                ' key; any other value, or no setting, picks the plain key.
                If Me.Settings("TypeOfIssueList") IsNot Nothing Then
                    If Me.Settings("TypeOfIssueList").ToString() = Common.TypeOfIssueList.Grid.ToString Then
                        globalSettingName = "CoverStoryGridTemplateFile"
                    Else
                        globalSettingName = "CoverStoryTemplateFile"
                    End If
                Else
                    globalSettingName = "CoverStoryTemplateFile"
                End If

                ' The module setting under that key names the template file; when it is missing,
                ' the portal's global DefaultArticleListTemplate value is used instead.
                If Me.Settings(globalSettingName) IsNot Nothing Then
                    strControlToLoad = Me.Settings(globalSettingName).ToString()
                Else
                    strControlToLoad = (New ControllerGlobalSettings()).GetGlobalSettingLogical(Me.PortalId, Common.GlobalSettingsKeys.DefaultArticleListTemplate)
                End If

                Dim ListSection As ArticleListBase

                ' The file is loaded from the Templates folder under Common.PathToArticleList and
                ' must derive from ArticleListBase, otherwise the cast throws.
                ListSection = CType(LoadControl(Common.PathToArticleList + "Templates/" + strControlToLoad), ArticleListBase)
                ' Sharing the host's module configuration and resource file lets the template read
                ' the same settings and localized text.
                ListSection.ModuleConfiguration = Me.ModuleConfiguration
                ListSection.LocalResourceFile = Me.LocalResourceFile

                Dim lst As New List(Of DAL.InfoArticle)
                lst.Add(coverStory)
                ListSection.Articles = lst
                StrongStartControl.Controls.Add(ListSection)
            End If

        End If
    End Sub

#End Region

#Region "Public Methods"

    Public Property IssueID As Integer
        Get
            ' Keys carry ModuleId so two instances of this module on one page keep separate
            ' values; a missing key reads as -1.
            If ViewState("IssuePreview_IssueID" & ModuleId.ToString()) IsNot Nothing Then
                Return CInt(ViewState("IssuePreview_IssueID" & ModuleId.ToString()).ToString())
            Else
                Return -1
            End If
        End Get
        Set(value As Integer)
            ViewState("IssuePreview_IssueID" & ModuleId.ToString()) = value
        End Set
    End Property

    Public Property IssueList As List(Of DAL.InfoIssue)
        Get
            If ViewState("IssuePreview_IssueList" & ModuleId.ToString()) IsNot Nothing Then
                Return CType(ViewState("IssuePreview_IssueList" & ModuleId.ToString()), List(Of DAL.InfoIssue))
            Else
                Return Nothing
            End If
        End Get
        Set(value As List(Of DAL.InfoIssue))
            ViewState("IssuePreview_IssueList" & ModuleId.ToString()) = value
        End Set
    End Property

    ''' <summary>
    ''' Reads NumberOfColumnsInGrid, falling back to 1 when it is missing or not an integer, e.g.
    ''' "3" gives 3 and "abc" gives 1.
    ''' </summary>
    Protected ReadOnly Property Columns As Integer
        Get
            Try
                If Settings("NumberOfColumnsInGrid") IsNot Nothing Then
                    Return Integer.Parse(Settings("NumberOfColumnsInGrid").ToString())
                End If
                Return 1
            Catch obExc As Exception
                Return 1
            End Try
        End Get
    End Property

    Public Sub FillIssueObject()
        ' Runs only when no list is stored yet, so on postbacks that carry ViewState the earlier
        ' choice is kept and the issue is not fetched again.
        If ViewState("IssuePreview_IssueList" & ModuleId.ToString()) Is Nothing Then
            Dim OnlyLoadOne As Integer
            If Integer.TryParse(Me.Request.Params("IssueID"), OnlyLoadOne) Then
                ' read in a specific issue
                IssueID = OnlyLoadOne
                IssueList = New List(Of DAL.InfoIssue)
                Dim objIssue As DAL.InfoIssue = (New ControllerIssue).GetIssue(IssueID, False, PortalId)
                IssueList.Add(objIssue)
            Else
                ' Only the first issue returned is used; if there are none, IssueList stays
                ' Nothing and Page_Load hides the repeater.
                Dim issues As List(Of DAL.InfoIssue) = (New ControllerIssue).GetApprovedIssues(PortalId, True, DateTime.Now(), String.Empty, Common.GetCurrentCulture)
                If issues.Count > 0 Then
                    IssueList = New List(Of DAL.InfoIssue)
                    IssueList.Add(issues(0))
                    IssueID = issues(0).IssueID
                End If
            End If
        End If
    End Sub

#End Region

#Region "Properties"

    Protected Property UserCanEdit As Boolean
        Get
            ' The edit check runs once and its result is cached in ViewState under a key carrying
            ' ModuleId; later reads use the cached value.
            If ViewState("UserCanEdit" & ModuleId) IsNot Nothing Then
                Return CType(ViewState("UserCanEdit" & ModuleId), Boolean)
            Else
                ViewState("UserCanEdit" & ModuleId) = Common.UserCanEditArticle(Me.UserInfo, Me.PortalId)
                Return CType(ViewState("UserCanEdit" & ModuleId), Boolean)
            End If
        End Get
        Set(value As Boolean)
            ViewState("UserCanEdit" & ModuleId) = value
        End Set
    End Property

#End Region

End Class
