Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions.Exceptions
Imports DotNetNuke.Services.Localization

''' <summary>
''' Adds, edits or deletes a category (?ItemID&amp;mid): title, description, image, parent,
''' moderator, auto-approve, e-mail notification and address, category link, and its view and add
''' roles through CategoryPermissionsGrid. An existing category also lists its translations (edited
''' in CategoryLanguageEdit) and can hand its articles to another category. A parent that is the
''' category itself or one of its sub-categories is refused.
''' </summary>
Partial Public MustInherit Class EditCategory
    Inherits Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' Stays Null.NullInteger when the request has no ItemID, and every handler below reads that as
    ''' adding a new category; a numeric ItemID puts the page into editing.
    ''' </summary>
    Private itemId As Integer = Null.NullInteger

    ''' <summary>
    ''' Reads the role list that the settings page stores under this key through UpdateRole.
    ''' </summary>
    Protected ReadOnly Property ContentManagementRoles() As String
        Get
            Return CStr(Settings("ContentManagementRoles"))
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' Passes only users who can edit the module or who belong to one of the content
            ' management roles; the True argument ends the response, so nothing below runs for
            ' anyone else.
            If Not IsEditable And Not PortalSecurity.IsInRoles(ContentManagementRoles) Then
                Response.Redirect(NavigateURL(), True)
            End If
            ' Runs on every request, postbacks included, so the click handlers work on the same
            ' itemId the form was built for; a non-numeric ItemID throws and is reported by the
            ' Catch.
            If Request.Params("ItemID") IsNot Nothing Then itemId = Integer.Parse(Request.Params("ItemID"))
            Dim objCategories As New CategoryController
            Dim objCategory As CategoryInfo = Nothing
            If Not Null.IsNull(itemId) Then
                objCategory = objCategories.Get(itemId, ModuleId)
                ' An ItemID with no category in this module ends the request instead of falling
                ' back to adding a new category.
                If objCategory Is Nothing Then Response.Redirect(NavigateURL(), True)
            End If
            ' Set on every request, before the click handlers read the view and add permissions
            ' from the grid; it is Nothing when adding.
            ctlPermissions.Category = objCategory

            If Not Page.IsPostBack Then
                cmdDelete.Attributes.Add("onClick", "javascript:return confirm('" & Localization.GetString("DeleteItem") & "');")
                ' The value of each item is an ItemID, and cmdUpdate_Click parses the selected one
                ' as an integer.
                cboParent.DataSource = objCategories.GetByModules(ModuleId, True, True)
                cboParent.DataTextField = "Title"
                cboParent.DataValueField = "ItemID"
                cboParent.DataBind()
                ' Delete, translations and moving articles need a stored category, so those rows
                ' are hidden when adding.
                cmdDelete.Visible = objCategory IsNot Nothing
                trLanguages.Visible = objCategory IsNot Nothing
                trMove.Visible = objCategory IsNot Nothing
                If objCategory IsNot Nothing Then
                    txtTitle.Text = objCategory.Title
                    txtDescription.Text = objCategory.Description
                    ctlImage.Url = objCategory.ImagePath
                    ' Only selects a parent that is in the list, because setting SelectedValue to
                    ' a missing value throws.
                    If cboParent.Items.FindByValue(objCategory.ParentID.ToString) IsNot Nothing Then cboParent.SelectedValue = objCategory.ParentID.ToString
                    txtModerator.Text = objCategory.Moderator
                    chkAutoApprove.Checked = objCategory.IsAutoApprove
                    chkEmailNotification.Checked = objCategory.IsEmailNotification
                    txtEmailAddress.Text = objCategory.EmailAddress
                    txtCategoryLink.Text = objCategory.CategoryLink
                    BindLanguages()
                    cboMoveTo.DataSource = objCategories.GetByModules(ModuleId, False, True)
                    cboMoveTo.DataTextField = "Title"
                    cboMoveTo.DataValueField = "ItemID"
                    cboMoveTo.DataBind()
                    ' Takes the category itself out of the targets, so its articles cannot be
                    ' moved onto itself.
                    If cboMoveTo.Items.FindByValue(itemId.ToString) IsNot Nothing Then cboMoveTo.Items.Remove(cboMoveTo.Items.FindByValue(itemId.ToString))
                End If
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub BindLanguages()
        lstLanguages.DataSource = New CategoryLanguageController().CategoryLanguageGetByCategory(itemId)
        lstLanguages.DataBind()
        ' The add link carries cid so the translation editor knows which category it belongs to.
        lnkAddLanguage.NavigateUrl = NavigateURL(TabId, "CategoryLanguageEdit", "cid=" & itemId.ToString, "mid=" & ModuleId.ToString)
    End Sub

    ''' <summary>The address of a translation's editor.</summary>
    Protected Function GetLanguageUrl(ByVal languageItemId As Object) As String
        ' Unlike the add link, this one also carries the ItemId of the existing translation.
        Return NavigateURL(TabId, "CategoryLanguageEdit", "ItemId=" & languageItemId.ToString, "cid=" & itemId.ToString, "mid=" & ModuleId.ToString)
    End Function

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        Try
            ' If any validator fails, nothing is saved.
            If Not Page.IsValid Then Exit Sub
            Dim objCategories As New CategoryController
            Dim objCategory As CategoryInfo
            If Null.IsNull(itemId) Then
                objCategory = New CategoryInfo
                objCategory.ItemID = Null.NullInteger
                objCategory.ModuleID = ModuleId
                objCategory.CreatedDate = Now
                objCategory.CreatedByUser = UserId.ToString
                ' Places a new category after the existing ones in steps of 10; with 4 categories
                ' already in the module it gets 40.
                objCategory.ViewOrder = objCategories.GetByModules(ModuleId).Count * 10
            Else
                ' Editing starts from the stored record, so fields that are not on the form keep
                ' their stored values.
                objCategory = objCategories.Get(itemId, ModuleId)
            End If
            objCategory.Title = txtTitle.Text
            objCategory.Description = txtDescription.Text
            objCategory.ImagePath = ctlImage.Url
            objCategory.Moderator = txtModerator.Text
            objCategory.IsAutoApprove = chkAutoApprove.Checked
            objCategory.IsEmailNotification = chkEmailNotification.Checked
            objCategory.EmailAddress = txtEmailAddress.Text
            objCategory.CategoryLink = txtCategoryLink.Text
            objCategory.ViewRoles = ctlPermissions.GetViewPermission()
            objCategory.AddRoles = ctlPermissions.GetAddPermission()
            ' A stored parent at Level 1 makes this category Level 2, and no parent gives Level 0.
            Dim parentId As Integer = Integer.Parse(cboParent.SelectedValue)
            objCategory.ParentID = parentId
            If Null.IsNull(parentId) Then
                objCategory.Level = 0
            Else
                Dim objParent As CategoryInfo = objCategories.Get(parentId, ModuleId)
                objCategory.Level = objParent.Level + 1
            End If
            If Null.IsNull(itemId) Then
                objCategories.Add(objCategory)
            Else
                ' Only checked when editing, because a new category has no sub-categories yet; a
                ' rejected parent shows the message and saves nothing.
                If parentId = itemId OrElse Not objCategories.CheckSubCategories(objCategory) Then
                    lblMessage.Text = Localization.GetString("InvalidParent", LocalResourceFile)
                    Exit Sub
                End If
                objCategories.Update(objCategory)
                ' Receives the category with its new parent and level, after the category itself
                ' is stored.
                objCategories.UpdateSubCategories(objCategory)
            End If
            ' Reached only after a successful save; errors go to the Catch and the page stays.
            Response.Redirect(EditUrl("CategoryList"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Try
            ' In add mode there is nothing to delete, but the user still goes back to the list.
            If Not Null.IsNull(itemId) Then Call New CategoryController().Delete(itemId)
            Response.Redirect(EditUrl("CategoryList"), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Response.Redirect(EditUrl("CategoryList"), True)
    End Sub

    ''' <summary>Gives the category's articles to the category chosen.</summary>
    Private Sub cmdMoveArticles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMoveArticles.Click
        Try
            ' Needs both a stored category and a chosen target; SelectedValue is empty when the
            ' target list has no items.
            If Not Null.IsNull(itemId) AndAlso cboMoveTo.SelectedValue <> "" Then
                ' The page stays open and shows a message instead of redirecting.
                Call New ArticleAssignedCategoriesController().MoveArticles(itemId, Integer.Parse(cboMoveTo.SelectedValue))
                lblMessage.Text = Localization.GetString("ArticlesMoved", LocalResourceFile)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
End Class
