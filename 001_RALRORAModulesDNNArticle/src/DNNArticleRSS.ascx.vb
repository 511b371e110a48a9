' Serves an RSS feed as UTF-8 XML for one article module, taking portal, module and category from
' the query string. Page_Load parses those values and writes whatever BuildRSS returns. BuildRSS
' filters the category list, reads the module's RssDisplayNumber setting, queries active, approved
' articles through the shared controller and hands them to RssBuilder to produce the XML.
Imports DotNetNuke
Imports DotNetNuke.Entities
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports System.Web.Caching
Imports System.Text
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Public MustInherit Class DNNArticleRSS
    Inherits DotNetNuke.Framework.PageBase
    Dim ViewTab As Integer
    Protected XML As System.Web.UI.WebControls.Label

    Private ctl As New DNNArticleController

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Response.ContentType = "text/xml"
            Response.ContentEncoding = System.Text.Encoding.UTF8

            ' The portal defaults to the current portal settings and is overridden by a portalid
            ' parameter.
            Dim PortalId As Integer = PortalSettings.PortalId
            Dim ModuleId As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
            Dim TabId As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
            Dim Categoryid As String = ""

            If Not Request.QueryString("tabid") Is Nothing Then
                TabId = CInt(Request.QueryString("tabid"))
            End If

            If Not Request.QueryString("moduleid") Is Nothing Then
                ModuleId = CInt(Request.QueryString("moduleid"))
            End If
            If Not Request.QueryString("categoryid") Is Nothing Then
                Categoryid = (Request.QueryString("categoryid"))
            End If
            If Not Request.QueryString("portalid") Is Nothing Then
                PortalId = CInt(Request.QueryString("portalid"))
            End If
            Response.Write(BuildRSS(PortalId, TabId, ModuleId, Categoryid))
        Catch ex As Exception
            ' On any failure, including a non-numeric tabid, moduleid or portalid, the error is
            ' logged and an error status is returned with an empty body.
            DotNetNuke.Services.Exceptions.Exceptions.LogException(ex)
            Response.Clear()
            Response.ContentType = "text/plain"
            Response.StatusCode = 500
        End Try
    End Sub

#End Region


    Private Function BuildRSS(ByVal PortalId As Integer, ByVal TabID As Integer, ByVal ModuleId As Integer, ByVal Categoryid As String) As String
        Dim xmlRSSItems As String

        Dim NewPage As Boolean = True
        Dim WhereClause As String
        Dim intRecords As Integer
        Dim colArticles As List(Of DNNArticleInfo)
        Dim objModuleID As String
        Dim rssX As RssBuilder
        Dim UserId As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
        ' The current user's id, or Null.NullInteger when no user info is available, is passed to
        ' the article query.
        If DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo IsNot Nothing Then
            UserId = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo().UserID
        End If
        If Request.Item("cp") IsNot Nothing Then
            ' Request.Item searches the query string, form, cookies and server variables, so cp
            ' may come from any of them. The value must convert with CBool and is passed to the
            ' query as its new-page flag.
            NewPage = CBool(Request.Item("cp"))
        End If


        ' Any occurrence of -1 turns off category filtering; for example "3,-1" gives an empty
        ' where clause and the module's articles from all categories.
        If Categoryid.IndexOf("-1") >= 0 Then
            WhereClause = ""
        ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(Categoryid, "^[0-9,\s]*$") Then
            ' only a list of category ids is accepted
            WhereClause = ""
        Else
            ' A value such as "3, 7" passes the check and goes to the query unchanged.
            WhereClause = Categoryid.ToString
        End If

        ' Without a moduleid no query runs and the feed body is empty.
        If Null.IsNull(ModuleId) = True Then
            objModuleID = ""
            xmlRSSItems = ""
        Else

            objModuleID = ModuleId.ToString


            Dim objModuleController As New Entities.Modules.ModuleController
            Dim colmodSettings As Hashtable = objModuleController.GetModuleSettings(ModuleId)

            intRecords = 100
            ' CStr of a missing setting is an empty string, so the default of 100 holds. A
            ' non-numeric setting throws here.
            If CStr(colmodSettings("RssDisplayNumber")) <> "" Then
                ' For example, a setting of "20" limits the feed to the 20 newest articles.
                intRecords = Integer.Parse(CStr(colmodSettings("RssDisplayNumber")))
            End If

            ' Only active, approved articles from the given portal and module are returned, newest
            ' first, up to intRecords.
            colArticles = ctl.GetTopArticlesBySQL(PortalId, objModuleID, WhereClause, "PublishDate desc", intRecords, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, UserId, NewPage, -1, Null.NullDate, Null.NullDate)


            rssX = New RssBuilder(ModuleId, PortalSettings)


            xmlRSSItems = rssX.BuildRSS(colArticles)
        End If


        Return xmlRSSItems
    End Function

End Class
