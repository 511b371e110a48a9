' Lists a module's articles in a DataList for content managers and applies bulk actions to the
' rows whose chkItem box is ticked: select or clear all, delete, approve and unapprove. Page_Load
' turns away users who can neither edit the module nor belong to the ContentManagementRoles
' setting, fills the category dropdowns on the first load only, then rebinds the list on every
' request. Each bulk action reads the article id from the row's lbID label, calls
' DNNArticleController and ends with BindArticles, so the list shows the new state.
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Exceptions.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports System.Web.UI.WebControls


Partial Public Class DNNArticleList
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase
#Region "Event Handlers"

    ''' <summary>
    ''' Select all the articles
    ''' </summary>
    Private Sub cmdSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSelectAll.Click
        Dim chk As CheckBox
        Dim di As DataListItem
        ' Only the checkbox states change on the server; nothing is saved until a bulk action
        ' button posts back.
        For Each di In lst.Items
            chk = CType(di.FindControl("chkItem"), CheckBox)
            chk.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Unselect all the articles
    ''' </summary>
    Private Sub cmdUnSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUnSelectAll.Click
        Dim chk As CheckBox
        Dim di As DataListItem
        For Each di In lst.Items
            chk = CType(di.FindControl("chkItem"), CheckBox)
            chk.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Approve the articles
    ''' </summary>
    Private Sub cmdApprove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApprove.Click
        ' MakeApprove flips only articles whose IsApproved equals its argument, so passing False
        ' approves the ticked articles that are still unapproved and leaves approved ones
        ' untouched.
        MakeApprove(False)
    End Sub

    ''' <summary>
    ''' unapprove the articles
    ''' </summary>
    Private Sub cmdUnApprove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUnApprove.Click
        ' Passing True clears approval only on ticked articles that are currently approved.
        MakeApprove(True)
    End Sub

    ''' <summary>
    ''' Cancel the action
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Delete the articles
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Dim chk As CheckBox
        Dim di As DataListItem
        Dim ctl As New DNNArticleController
        Dim li As System.Web.UI.WebControls.Label
        Dim sID As String
        For Each di In lst.Items
            chk = CType(di.FindControl("chkItem"), CheckBox)
            ' Unticked rows are skipped, and the id comes from the row's lbID label text, so that
            ' label must hold an integer article id.
            If chk.Checked Then
                ' delete it
                li = CType(di.FindControl("lbID"), Label)
                sID = li.Text
                ctl.DeleteDNNArticle(ModuleId, CInt(sID))
            End If
        Next
        'reload
        BindArticles()
    End Sub

    ''' <summary>
    ''' Catagory selection changed handler
    ''' </summary>
    Protected Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCategory.SelectedIndexChanged
        BindArticles()
    End Sub

    ''' <summary>
    ''' Page Load
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' prevent from non auth user
        If (Not Me.IsEditable) And (Not PortalSecurity.IsInRoles(Me.ContentManagementRoles)) Then
            Response.Redirect(NavigateURL(), True)
        End If
        If Not Page.IsPostBack Then
            ' The browser confirm box returns false when the user declines, which cancels the
            ' postback and with it the delete. The text comes from the shared DeleteItem resource,
            ' not from this control's resource file.
            cmdDelete.Attributes.Add("onClick", "javascript:return confirm('" & DotNetNuke.Services.Localization.Localization.GetString("DeleteItem") & "');")
            ' Categories are bound only on the first load, so the user's dropdown selections
            ' survive postbacks.
            BindCategory()

        End If
        ' reload articles when post back
        BindArticles()

    End Sub

#End Region
#Region "Private Methods"

    ''' <summary>
    ''' Bind the article list
    ''' </summary>
    Private Sub BindArticles()
        Dim CatagoryID As Integer = Null.NullInteger
        If cboCategory.SelectedItem IsNot Nothing Then
            ' The All entry carries Null.NullInteger as its value, so choosing it parses back to a
            ' null id and the module-wide query below runs instead of a category query.
            CatagoryID = Integer.Parse(cboCategory.SelectedValue)
        End If
        Dim ctl As New DNNArticleController
        Dim colArticles As List(Of DNNArticleInfo)
        If Not Null.IsNull(CatagoryID) Then
            ' Both queries return at most 500 articles, newest first, with no filter on display,
            ' approval or featured state, so inactive and unapproved articles are listed for
            ' management.
            colArticles = ctl.GetTopArticlesBySQL(-1, "", CatagoryID.ToString, "publishdate DESC", 500, DisplayType.All, ApprovedDisplayType.All, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)
        Else
            colArticles = ctl.GetTopArticlesBySQL(-1, ModuleId.ToString, "", "publishdate DESC", 500, DisplayType.All, ApprovedDisplayType.All, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)
        End If

        lst.DataSource = colArticles
        lst.DataBind()
        ' An empty list hides the action buttons, so no bulk action is offered when there is
        ' nothing to act on.
        If colArticles.Count = 0 Then
            SetButtonsVisible(False)
        Else
            SetButtonsVisible(True)
        End If
    End Sub


    ''' <summary>
    ''' Bind the catagory
    ''' </summary>
    Private Sub BindCategory()
        Dim ctl As New CategoryController
        Dim colCategories As ArrayList = ctl.GetByModules(ModuleId, False, True, True)
        ' This second list feeds the move-to dropdown and never gets the All entry.
        Dim colCategories2 As ArrayList = ctl.GetByModules(ModuleId, False, True, True)
        ' add the All category
        If ShowALLArticles Then
            Dim NewCat As New CategoryInfo
            NewCat.Title = DotNetNuke.Services.Localization.Localization.GetString("AllArticle.Text", LocalResourceFile)
            NewCat.ItemID = Null.NullInteger
            ' The All entry is added only when the module has at least one category; with none,
            ' cboCategory stays empty, SelectedItem is Nothing and BindArticles lists the whole
            ' module.
            If colCategories.Count > 0 Then
                colCategories.Insert(0, NewCat)
            End If
        End If
        cboCategory.DataValueField = "ItemID"
        cboCategory.DataTextField = "Title"
        cboCategory.DataSource = colCategories
        cboCategory.DataBind()
        ' second dropdown for move to wants all categories
        cboNewCategory.DataValueField = "ItemID"
        cboNewCategory.DataTextField = "Title"
        cboNewCategory.DataSource = colCategories2
        cboNewCategory.DataBind()
    End Sub


    ''' <summary>
    ''' toggle the approval condition
    ''' </summary>
    ''' <param name="b"> the approval condition to be set to </param>
    Private Sub MakeApprove(ByVal b As Boolean)
        Dim chk As CheckBox
        Dim di As DataListItem
        Dim ctl As New DNNArticleController
        Dim li As Label
        Dim sID As String
        Dim objItem As DNNArticleInfo
        For Each di In lst.Items
            chk = CType(di.FindControl("chkItem"), CheckBox)
            If chk.Checked Then
                ' Approve it
                li = CType(di.FindControl("lbID"), Label)
                sID = li.Text
                ' update
                objItem = ctl.GetDnnArticle(ModuleId, CInt(sID))
                ' make approval
                If objItem.IsApproved = b Then
                    objItem.IsApproved = Not b
                    ctl.UpdateDnnArticle(objItem)
                End If
            End If
        Next
        'reload
        BindArticles()
    End Sub

    ''' <summary>
    ''' Set the buttons visible according to list count
    ''' </summary>
    Private Sub SetButtonsVisible(ByVal b As Boolean)
        cmdDelete.Visible = b
        cmdSelectAll.Visible = b
        ' The move buttons stay hidden whatever the list count.
        cmdHideMove.Visible = False
        cmdMoveto.Visible = False
        cmdApprove.Visible = b
        cmdUnApprove.Visible = b
        cmdUnSelectAll.Visible = b
    End Sub
#End Region
#Region "Custom Propeties"
    Private ReadOnly Property ContentManagementRoles() As String
        Get
            ' A missing or empty setting yields an empty role list.
            If (Not Settings("ContentManagementRoles") Is Nothing) AndAlso CStr(Settings("ContentManagementRoles")) <> "" Then
                Return CStr(Settings("ContentManagementRoles"))
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property ShowALLArticles() As Boolean
        Get
            ' Always True, so BindCategory adds the All entry whenever categories exist.
            Dim showALL As Boolean = True
            Return showALL
        End Get
    End Property

#End Region
End Class
