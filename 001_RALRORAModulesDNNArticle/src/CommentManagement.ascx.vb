' Lets editors and approvers page through a module's article comments, delete them or flip their
' hidden state, and keeps each article's visible-comment count in step. Page_Load checks access,
' creates the token processor that GetCommentContent needs while the list binds, and on first load
' calls InitPage. InitPage either binds the whole list or hands paging to MyPageNav, whose
' PageIndexChanged event binds one slice and records the page in session through CurPage. Row
' commands change a comment, recount its article and call InitPage again, because Page_Load binds
' only on the first request.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Public Class CommentManagement
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Event Handlers "
    Protected WithEvents lstComments As System.Web.UI.WebControls.DataList
    Protected WithEvents MyPageNav As PageNav

    ''' <summary>
    ''' List supplied from outside through MyDataSource; while it is Nothing, DataSource loads the
    ''' module's comments itself and Page_Load applies its access check.
    ''' </summary>
    Dim myOutDataSource As ArrayList = Nothing
    ''' <summary>
    ''' Created anew in Page_Load on every request, before any binding, because GetCommentContent
    ''' calls it for each list row.
    ''' </summary>
    Dim commenttoken As CommentTokenProcess

    Public Sub New()

    End Sub
#End Region

#Region "Databind"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' MyPageNav_PageIndexChanged run when page changed
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Private Sub MyPageNav_PageIndexChanged(ByVal BeginItem As Integer, ByVal Number As Integer) Handles MyPageNav.PageIndexChanged
        ' Stores the page in session so a later InitPage, such as the one after a row command,
        ' reopens the same page.
        CurPage = MyPageNav.CurrentPage
        ' BeginItem is a zero-based offset: with BeginItem 20 and Number 5 the list shows items 20
        ' through 24. DataSource is called again here, so the comments are reloaded on each page
        ' change.
        Me.lstComments.DataSource = DataSource.GetRange(BeginItem, Number)
        Me.lstComments.DataBind()
    End Sub
#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Page_Load runs when this control is loaded
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without an external list, only users who can edit the module or who belong to the
        ' approve-comment roles may stay; the redirect ends the response. VB And evaluates all
        ' three terms.
        If MyDataSource Is Nothing And Not IsEditable And PortalSecurity.IsInRoles(ApproveCommentRoles) = False Then
            Response.Redirect(NavigateURL(), True)
        End If

        commenttoken = New CommentTokenProcess()

        ' Postbacks skip this, so handlers that change data must call InitPage themselves.
        If Page.IsPostBack = False Then
            InitPage()
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' rebinding the datasource after paging
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Sub InitPage()
        Dim DNNArticleCommentController As New DNNArticleCommentController
        Dim theArrayList As ArrayList
        theArrayList = DataSource()

        Dim PageSize As Integer = 10
        ' Ten or fewer items fit on one page, so the pager is hidden and everything binds at once;
        ' with 25 items the pager is shown with TotalNumber 25 and page size 10.
        If PageSize >= theArrayList.Count Then
            MyPageNav.Visible = False
            Me.lstComments.DataSource = theArrayList
            Me.lstComments.DataBind()
        Else
            MyPageNav.Visible = True
            MyPageNav.PageSize = PageSize
            MyPageNav.TotalNumber = theArrayList.Count
            ' Reopens the page stored in session, or page 0 if none is stored.
            MyPageNav.RefreshPage(CurPage)
            ''' databind will run inside MyPageNav.RefreshPage()
        End If
    End Sub


#Region "Private Property"

    Public Property MyDataSource() As ArrayList
        Get
            Return myOutDataSource
        End Get
        Set(ByVal Value As ArrayList)
            myOutDataSource = Value
        End Set
    End Property

    Public Function DataSource() As ArrayList
        ' Nothing is cached: each call without an external list asks the controller again.
        If myOutDataSource Is Nothing Then

            Dim DNNArticleCommentController As New DNNArticleCommentController
            Dim theArrayList As ArrayList = DNNArticleCommentController.GetByModuleID(ModuleId)

            Return theArrayList
        Else
            Return myOutDataSource
        End If
    End Function


    Public Property CurPage() As Integer
        Get

            ' The key joins tab and module IDs, so tab 5 and module 12 give
            ' 5_12_Commentmanagement_CurPage, and each module instance remembers its own page for
            ' the whole session.
            If Session(TabId.ToString & "_" & ModuleId.ToString & "_Commentmanagement_CurPage") Is Nothing Then
                Return 0
            Else
                Return CType(Session(TabId.ToString & "_" & ModuleId.ToString & "_Commentmanagement_CurPage"), Integer)
            End If
        End Get
        Set(ByVal Value As Integer)
            Session(TabId.ToString & "_" & ModuleId.ToString & "_Commentmanagement_CurPage") = Value
        End Set
    End Property


    Public ReadOnly Property ApproveCommentRoles() As String
        Get
            ' A missing or empty setting gives an empty role list.
            If Not (Settings.Item(MySettings.ApproveCommentRoles) Is Nothing) AndAlso CType(Settings.Item(MySettings.ApproveCommentRoles), String) <> "" Then
                Return CType(Settings.Item(MySettings.ApproveCommentRoles), String)
            End If
            Return ""
        End Get
    End Property

#End Region


    Protected Function GetCommentContent(ByVal DataItem As Object, Optional ByVal Temp As String = "") As String
        If Temp = "" Then
            Temp = Me.CommentTemplate
        End If
        ' Templates that do not show the title get a link to the article, opening in a new window,
        ' placed in front of them.
        If Temp.IndexOf("[ARTICLETITLE]") < 0 Then
            Temp = "<a href='[VIEWURL]' target='_blank'>[ARTICLETITLE]</a></br>" & Temp
        End If

        ' Lets templates use either [CREATEDBYUSERNAME] or [CREATEDBYUSER]; the token processor
        ' only receives the latter.
        Dim replacedTemp As String = Temp.Replace("[CREATEDBYUSERNAME]", "[CREATEDBYUSER]")
        ' DataItem must be a DNNArticleCommentInfo, otherwise the cast throws.
        Dim objDNNArticleComment As DNNArticleCommentInfo = CType(DataItem, DNNArticleCommentInfo)

        Dim myContent As String = commenttoken.GetCommentContent(objDNNArticleComment, replacedTemp, Me.PortalSettings, TabId, UserInfo)
        Return myContent
    End Function

#Region " Private Methods "

    Private Sub lstComments_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstComments.ItemCommand
        ' CommandArgument carries the comment ID.
        Dim CommentId As Integer = CType(e.CommandArgument, Integer)
        Dim DNNArticleCommentController As New DNNArticleCommentController()
        ' Loaded before any delete so its article ID is still known for the recount below.
        Dim objDNNArticleComment As DNNArticleCommentInfo = DNNArticleCommentController.Get(CommentId)
        If e.CommandName = "Delete" Then
            DNNArticleCommentController.Delete(CommentId)
        Else
            objDNNArticleComment.Hidden = Not (objDNNArticleComment.Hidden)
            DNNArticleCommentController.Update(objDNNArticleComment)
        End If
        ''Update DNNArticle comment number
        Dim DNNArticleController As New DNNArticleController
        Dim objDNNArticle As DNNArticleInfo = DNNArticleController.GetDNNArticle(ModuleId, objDNNArticleComment.DNNArticleID)
        Dim CommentArray As ArrayList

        ' The stored count covers only visible comments, so it is recomputed from the database
        ' after every delete or toggle.
        CommentArray = DNNArticleCommentController.GetNotHiddenByDNNArticle(objDNNArticleComment.DNNArticleID)
        objDNNArticle.CommentNumber = CommentArray.Count
        DNNArticleController.UpdateDNNArticle(objDNNArticle)

        ' Rebinds with fresh data on the page stored in session.
        InitPage()
    End Sub

#End Region


#Region " Protected Properties "
    Public ReadOnly Property CommentTemplate() As String
        Get
            If Not (Settings.Item(MySettings.CommentTemplate) Is Nothing) AndAlso CType(Settings.Item(MySettings.CommentTemplate), String) <> "" Then
                Return CType(Settings.Item(MySettings.CommentTemplate), String)
            End If
            ' Falls back to the localized default when the module has no template of its own.
            Return Localization.GetString("CommentTemplate.Text", LocalResourceFile)
        End Get
    End Property
#End Region


#Region " Protected Methods "

    ''' <summary>
    ''' A hidden comment offers Approve and a visible one UnApprove, matching the toggle in
    ''' lstComments_ItemCommand.
    ''' </summary>
    Protected Function GetApproveText(ByVal hidden As Boolean) As String
        If hidden Then
            Return Localization.GetString("Approve", LocalResourceFile)
        Else
            Return Localization.GetString("UnApprove", LocalResourceFile)
        End If
    End Function

    ''' <summary>
    ''' Hidden comments get the red style so they stand out in the list.
    ''' </summary>
    Protected Function GetApproveCSS(ByVal hidden As Boolean) As String
        If hidden Then
            Return "NormalRed"
        Else
            Return "CommandButton"
        End If
    End Function
#End Region

#Region "navigate"
    Protected WithEvents cmdCancel As LinkButton
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' Returns to the tab's default view without making changes.
        Response.Redirect(NavigateURL(), True)
    End Sub

#End Region


End Class
