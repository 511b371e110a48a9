' Works out which article an article-view module should show, using the module's settings table,
' the current request and the session. ViewArticleStatus is built for one module, portal, tab and
' user and captures the current session at construction, so it must be created inside a web
' request. GetArticleIDofArticleView picks an id according to the configured view type. Depending
' on that type, it falls back to an id remembered in the session, a fixed configured id, or the
' newest matching article found through DefaultArticle. BaseDataSource is the abstract base for
' classes that supply the article list to a list control.
Imports System
Imports System.Collections.Generic
Imports System.Web.SessionState
Imports DotNetNuke.Entities
Imports DotNetNuke.Common.Utilities

Public Class ViewArticleStatus
    Dim ModuleID As Integer
    Dim Settings As Hashtable
    Dim session As HttpSessionState
    Dim _portalid As Integer
    Dim _tabid As Integer
    Dim _userid As Integer
    ''' <summary>
    ''' Settings is read once here, so later changes to the module settings are not seen by this
    ''' instance.
    ''' </summary>
    Public Sub New(ByVal ViewModuleID As Integer, ByVal PortaliD As Integer, ByVal TabID As Integer, ByVal Userid As Integer)
        Dim objModules As New Entities.Modules.ModuleController
        ModuleID = ViewModuleID
        Settings = objModules.GetModuleSettings(ViewModuleID)
        session = System.Web.HttpContext.Current.Session
        _portalid = PortaliD
        _tabid = TabID
        _userid = Userid
    End Sub
    ''' <summary>
    ''' Returns an article id, or Null.NullInteger when nothing applies. A missing ViewArticleType
    ''' setting means ShowPassIn. When SavePassinid is on, an ArticleID from the query string is
    ''' also written to the session, so later requests without it return the same article under
    ''' ShowPassIn. Any view type not listed falls out of the Select, and the function returns 0. A
    ''' non-numeric ArticleID makes CInt throw.
    ''' </summary>
    Public Function GetArticleIDofArticleView() As Integer
        Dim request As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
        Dim ViewArticleType As ViewArticleType
        If Settings("ViewArticleType") IsNot Nothing Then
            ViewArticleType = CType(Settings("ViewArticleType"), ViewArticleType)
        Else
            ViewArticleType = ViewArticleType.ShowPassIn
        End If
        Select Case ViewArticleType
            Case ViewArticleType.ShowPassIn
                If request("ArticleID") IsNot Nothing Then
                    If Settings("SavePassinid") IsNot Nothing AndAlso CType(Settings("SavePassinid"), Boolean) Then
                        Me.CurrentItemID = CInt(request("ArticleID"))
                    End If
                    Return CInt(request("ArticleID"))
                Else
                    If Settings("SavePassinid") IsNot Nothing AndAlso CType(Settings("SavePassinid"), Boolean) Then
                        Return Me.CurrentItemID
                    Else
                        Return Null.NullInteger
                    End If

                End If
            Case ViewArticleType.ShowRecent
                If Me.DefaultArticle IsNot Nothing Then
                    Return Me.DefaultArticle.ItemId
                Else
                    Return Null.NullInteger
                End If

            Case ViewArticleType.ShowExisting
                ' A missing setting becomes a Nothing string, which VB compares as equal to "", so
                ' this branch also covers an unset value.
                If CStr(Settings("ExistingArticleID")) <> "" Then
                    Return CInt(Settings("ExistingArticleID"))
                Else
                    Return Null.NullInteger
                End If

            ' Checks the query string first, then the fixed configured article; unlike ShowPassIn,
            ' this case never reads the session id.
            Case ViewArticleType.ShowExistingByDefault
                If request("ArticleID") IsNot Nothing Then
                    If Settings("SavePassinid") IsNot Nothing AndAlso CType(Settings("SavePassinid"), Boolean) Then
                        Me.CurrentItemID = CInt(request("ArticleID"))
                    End If
                    Return CInt(request("ArticleID"))
                Else
                    If CStr(Settings("ExistingArticleID")) <> "" Then
                        Return CInt(Settings("ExistingArticleID"))
                    Else
                        Return Null.NullInteger
                    End If
                End If
            ' Checks the query string first, then falls back to the newest article from
            ' DefaultArticle.
            Case ViewArticleType.showRecentByDefault
                If request("ArticleID") IsNot Nothing Then
                    If Settings("SavePassinid") IsNot Nothing AndAlso CType(Settings("SavePassinid"), Boolean) Then
                        Me.CurrentItemID = CInt(request("ArticleID"))
                    End If
                    Return CInt(request("ArticleID"))
                ElseIf Me.DefaultArticle IsNot Nothing Then
                    Return Me.DefaultArticle.ItemId
                Else
                    Return Null.NullInteger
                End If
        End Select
    End Function
#Region "Session property"
    ''' <summary>
    ''' The session key combines portal, tab and module; for example, portal 0, tab 55 and module
    ''' 372 give "0_55_372_CurrentID", so two view modules never share a remembered id.
    ''' </summary>
    Protected Property CurrentItemID() As Integer
        Get
            If session(_portalid.ToString & "_" & _tabid.ToString & "_" & ModuleID.ToString & "_CurrentID") IsNot Nothing Then
                Return CInt(session(_portalid.ToString & "_" & _tabid.ToString & "_" & ModuleID.ToString & "_CurrentID"))
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            session(_portalid.ToString & "_" & _tabid.ToString & "_" & ModuleID.ToString & "_CurrentID") = Value
        End Set
    End Property
#End Region
#Region "Get default article"
    Dim _defaultarticle As DNNArticleInfo = Nothing
    ''' <summary>
    ''' Queries at most 10 articles ordered by Publishdate desc and keeps the first. In
    ''' single-module mode it filters on SelectedModule and SelectedCategory, or passes an empty
    ''' module string when none is set. In multi-module mode it passes the SelectedModules string
    ''' and no category. A found article is cached for the life of this object, but an empty result
    ''' leaves the field Nothing, so each later access queries again.
    ''' </summary>
    Private ReadOnly Property DefaultArticle() As DNNArticleInfo
        Get
            If Me._defaultarticle Is Nothing Then
                Dim actrl As New DNNArticleController
                Dim list As List(Of DNNArticleInfo) = Nothing
                Dim retValue As String = ""
                Dim strCategory As String = ""
                If Not Me.MultiModules Then
                    If Not Null.IsNull(Me.SelectedModule) Then
                        retValue = Me.SelectedModule.ToString
                        strCategory = Me.SelectedCategory
                    Else
                        retValue = ""
                    End If
                Else

                    retValue = Me.SelectedModules
                    strCategory = ""
                End If

                list = actrl.GetTopArticlesBySQL(Me.SelectedPortalID, retValue, strCategory, "Publishdate desc", 10, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, Me._userid, True, -1, Null.NullDate, Null.NullDate)

                If list IsNot Nothing AndAlso list.Count > 0 Then
                    Me._defaultarticle = list(0)
                Else
                    Me._defaultarticle = Nothing
                End If
            End If


            Return Me._defaultarticle
        End Get
    End Property
#End Region

#Region "Get Setting From the list"
    ''' <summary>
    ''' Falls back to the portal given to the constructor when no portal is configured.
    ''' </summary>
    Private ReadOnly Property SelectedPortalID() As Integer
        Get
            If Settings("SelectedPortal") IsNot Nothing AndAlso CStr(Settings("SelectedPortal")) <> "" Then
                Return CInt(Settings("SelectedPortal"))
            Else
                Return Me._portalid
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Null.NullInteger when unset, which DefaultArticle checks before using the value.
    ''' </summary>
    Public ReadOnly Property SelectedModule() As Integer
        Get

            Dim r As Integer = Null.NullInteger
            If Settings("SelectedModule") IsNot Nothing AndAlso CStr(Settings("SelectedModule")) <> "" Then
                r = CInt(Settings("SelectedModule"))

            End If

            Return r
        End Get
    End Property
    Private ReadOnly Property MultiModules() As [Boolean]
        Get

            If Settings("MultiModules") IsNot Nothing AndAlso CStr(Settings("MultiModules")) <> "" Then
                Return CBool(Settings("MultiModules"))
            Else
                Return False
            End If
        End Get
    End Property
    Private ReadOnly Property SelectedModules() As String
        Get

            If Settings("SelectedModules") IsNot Nothing AndAlso CStr(Settings("SelectedModules")) <> "" Then
                Return CStr(Settings("SelectedModules"))
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the raw setting, which is Nothing when absent.
    ''' </summary>
    Public ReadOnly Property SelectedCategory() As String
        Get

            Return CStr(Settings("SelectedCategory"))

        End Get
    End Property


#End Region
End Class
''' <summary>
''' Subclasses produce the articles to show, given the list control that will display them.
''' </summary>
Public MustInherit Class BaseDataSource
    Public MustOverride Function GetDataSource(ByVal ctl As ctlArticleListBase) As List(Of DNNArticleInfo)

End Class
