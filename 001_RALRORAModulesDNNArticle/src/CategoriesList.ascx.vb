' Edit control that lists one module's categories and lets editors add, edit, reorder or change
' the level of a category. Only module editors or members of the ContentManagementRoles setting
' may stay on the page. Each reorder or level change is saved through CategoryController, then the
' page redirects back to CategoryList with selectedcategoryid. BindCategory uses that value to
' reselect the same category after the reload. Exceptions in the load and most click handlers go
' to DNN's module load exception handling.
Imports System.Web.UI
Imports DotNetNuke
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions.Exceptions

Partial Public MustInherit Class CategoriesList
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Control Declarations "
    ''' <summary>
    ''' Empty when unset; the string is passed straight to PortalSecurity.IsInRoles.
    ''' </summary>
    Protected ReadOnly Property ContentManagementRoles() As String
        Get
            If Not Settings("ContentManagementRoles") Is Nothing AndAlso CStr(Settings("ContentManagementRoles")) <> "" Then
                Return CType(Settings("ContentManagementRoles"), String)
            Else
                Return ""
            End If
        End Get
    End Property
#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A user is redirected only when both checks fail: no edit rights and no matching
            ' role. The True argument ends the response.
            If IsEditable = False And PortalSecurity.IsInRoles(ContentManagementRoles) = False Then
                Response.Redirect(NavigateURL(), True)
            End If

            ' Binding only on the first request keeps the user's list selection intact across
            ' postbacks.
            If Page.IsPostBack = False Then

                BindCategory()
            End If

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Rebuilds the list, then selects the item whose value equals the selectedcategoryid query
    ''' value; an unknown or missing value leaves nothing selected.
    ''' </summary>
    Private Sub BindCategory()
        lstCategories.Items.Clear()

        Dim _categoryController As New CategoryController
        Dim _categoryCollection As ArrayList = _categoryController.GetByModules(ModuleId, False, True)
        For Each _categoryInfo As CategoryInfo In _categoryCollection
            ' Appends the ID to each title for display; for example, Title "News" with ItemID 12
            ' shows as "News(12)".
            _categoryInfo.Title += "(" & _categoryInfo.ItemID.ToString() & ")"
        Next
        lstCategories.DataSource = _categoryCollection
        lstCategories.DataBind()
        Dim selCatID As String

        If Not (Request.Item("selectedcategoryid") Is Nothing) Then
            selCatID = Request("selectedcategoryid")

            If Not (lstCategories.Items.FindByValue(selCatID) Is Nothing) Then
                lstCategories.Items.FindByValue(selCatID).Selected = True
            End If
        End If

    End Sub



#End Region

#Region " Button Click Handlers "

    ''' <summary>
    ''' Opens EditCategory with only the module ID; unlike cmdEdit, no ItemID is passed.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            Response.Redirect(NavigateURL(TabId, "EditCategory", New String() {"mid=" + ModuleId.ToString()}), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEdit.Click
        ' Nothing happens when no category is selected; SelectedIndex is -1 in that case.
        If lstCategories.SelectedIndex <> -1 Then
            Response.Redirect(NavigateURL(TabId, "EditCategory", New String() {"ItemID=" + lstCategories.SelectedValue, "mid=" + ModuleId.ToString()}), True)

        End If
    End Sub
    ''' <summary>
    ''' Shared by both buttons; CommandName "left" lowers the level by 1 and "right" raises it by 1.
    ''' Any other name skips the update but still redirects.
    ''' </summary>
    Private Sub RightLeft_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLeft.Click, cmdRight.Click
        Try
            Dim _categoryInfo As CategoryInfo
            Dim objCategories As CategoryController
            If lstCategories.SelectedIndex <> -1 Then
                objCategories = New CategoryController
                ' Integer.Parse relies on the list values being numeric category IDs.
                _categoryInfo = objCategories.Get(Integer.Parse(lstCategories.SelectedValue), ModuleId)
                Select Case CType(sender, ImageButton).CommandName
                    Case "left"
                        objCategories.UpdateCategoryLevel(_categoryInfo, -1)
                    Case "right"
                        objCategories.UpdateCategoryLevel(_categoryInfo, 1)
                End Select
                ' Passing selectedcategoryid makes BindCategory reselect the moved category after
                ' the redirect.
                Response.Redirect(NavigateURL(TabId, "CategoryList", New String() {"mid=" + ModuleId.ToString(), "selectedcategoryid=" + _categoryInfo.ItemID.ToString()}), True)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Shared by both buttons; "up" moves the category one place earlier (-1) and "down" one place
    ''' later (+1), then redirects the same way as the level buttons.
    ''' </summary>
    Private Sub UpDown_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUp.Click, cmdDown.Click
        Try
            Dim _categoryInfo As CategoryInfo
            Dim objCategories As CategoryController
            If lstCategories.SelectedIndex <> -1 Then
                objCategories = New CategoryController
                _categoryInfo = objCategories.Get(Integer.Parse(lstCategories.SelectedValue), ModuleId)
                Select Case CType(sender, ImageButton).CommandName
                    Case "up"
                        objCategories.UpdateCategoryOrder(_categoryInfo, -1)
                    Case "down"
                        objCategories.UpdateCategoryOrder(_categoryInfo, 1)
                End Select
                Response.Redirect(NavigateURL(TabId, "CategoryList", New String() {"mid=" + ModuleId.ToString(), "selectedcategoryid=" + _categoryInfo.ItemID.ToString()}), True)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

End Class
