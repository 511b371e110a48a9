Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Exceptions.Exceptions
Imports DotNetNuke.Security
Imports DotNetNuke.Security.Roles
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Services.Localization

Partial Public MustInherit Class CategoryLanguageEdit
    Inherits Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' Id of the category-language entry being edited, read from the ItemId query value on every
    ''' request; Null.NullInteger means a new entry is being added.
    ''' </summary>
    Dim itemId As Integer = -1
    ''' <summary>
    ''' Id of the category the entry belongs to, taken from the cid query value; it is used for the
    ''' ownership check and for the return link.
    ''' </summary>
    Dim cid As Integer = -1

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Anyone who can neither edit this module nor is in the roles from the
            ' ContentManagementRoles setting is sent back to the page's default view.
            If Not (IsEditable) And Not (PortalSecurity.IsInRoles(ContentManagementRoles)) Then
                Response.Redirect(NavigateURL(), True)
            End If

            Dim objCategoryLanguageController As New CategoryLanguageController
            Dim objCategoryLanguageInfo As New CategoryLanguageInfo

            ' Determine ItemId of the category language entry to update
            If Not (Request.Params("ItemId") Is Nothing) Then
                ' A non-numeric ItemId makes Int32.Parse throw, and the Catch block below handles
                ' it.
                itemId = Int32.Parse(Request.Params("ItemId"))
            Else
                itemId = Null.NullInteger
            End If

            If Not (Request.Params("cid") Is Nothing) Then
                cid = Int32.Parse(Request.Params("cid"))
            Else
                cid = Null.NullInteger
            End If


            ' The form is filled only on the first request, so a postback keeps what the user
            ' typed instead of reloading stored values.
            If Not (Page.IsPostBack) Then
                ' obtain the category language object from the primary key
                ' determine if we are adding or updating

                bindlanguage()
                ' add onClick event to Delete control
                cmdDelete.Attributes.Add("onClick", "javascript:return confirm('" & DotNetNuke.Services.Localization.Localization.GetString("DeleteItem") & "');")

                ' With no ItemId the form stays empty for adding a new entry, and the Delete
                ' button is not shown.
                If Not (Null.IsNull(itemId)) Then
                    objCategoryLanguageInfo = objCategoryLanguageController.CategoryLanguageGet(itemId)

                    ' The entry is shown only if it exists and passes EntryBelongsHere; any other
                    ' ItemId, for example one from another module's category, redirects away.
                    If Not (objCategoryLanguageInfo Is Nothing) AndAlso EntryBelongsHere() Then
                        txtDescription.Text = objCategoryLanguageInfo.Description
                        txtTitle.Text = objCategoryLanguageInfo.Title
                        cboLanguage.SelectedValue = objCategoryLanguageInfo.Language
                        ' The language of an existing entry cannot be changed; only its title and
                        ' description can be edited.
                        cboLanguage.Enabled = False
                        ' Show cmdDelete
                        cmdDelete.Visible = True
                    Else
                        ' security violation attempt to access item not related to this Module
                        Response.Redirect(NavigateURL(), True)
                    End If
                End If

            End If

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub bindlanguage()
        Dim objCategoryLanguageController As New CategoryLanguageController
        Dim lstCategoryLanguageInfo As List(Of CategoryLanguageInfo)

        lstCategoryLanguageInfo = objCategoryLanguageController.CategoryLanguageGetByCategory(itemId)

        ' Fills the language list and passes the module's DefaultLanguage setting.
        pubModule.LoadLanguage(cboLanguage, DefaultLanguage)

    End Sub


    Public ReadOnly Property DefaultLanguage() As String
        Get
            ' CStr of a missing setting gives an empty string, so an unset DefaultLanguage also
            ' returns "".
            If CStr(Settings.Item("DefaultLanguage")) <> "" Then
                Return CStr(Settings.Item("DefaultLanguage"))
            Else
                Return ""
            End If
        End Get
    End Property

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            If Page.IsValid Then
                Dim objCategoryLanguageInfo As New CategoryLanguageInfo
                ' CBO.InitializeObject resets the object's properties to their null defaults
                ' before the form values are copied in.
                objCategoryLanguageInfo = CType(CBO.InitializeObject(objCategoryLanguageInfo, GetType(CategoryLanguageInfo)), CategoryLanguageInfo)
                objCategoryLanguageInfo.ItemID = itemId
                objCategoryLanguageInfo.CategoryID = cid
                objCategoryLanguageInfo.Title = txtTitle.Text
                objCategoryLanguageInfo.Description = txtDescription.Text
                objCategoryLanguageInfo.Language = cboLanguage.SelectedValue

                Dim objCategoryLanguageController As New CategoryLanguageController
                ' A missing ItemId adds a new entry. An existing ItemId is updated only when it
                ' passes EntryBelongsHere; otherwise nothing is saved, but the page still goes
                ' back.
                If Null.IsNull(itemId) Then
                    'Add new entry
                    objCategoryLanguageController.CategoryLanguageAdd(objCategoryLanguageInfo)
                ElseIf EntryBelongsHere() Then
                    'Update existing entry

                    objCategoryLanguageController.CategoryLanguageUpdate(objCategoryLanguageInfo)

                End If

                ' Redirect back to the category editor
                GoBack()
            End If

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Redirect back to the category editor
            GoBack()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Try
            ' Only Attempt to Delete an Item that is not New
            If Not (Null.IsNull(itemId)) AndAlso EntryBelongsHere() Then
                Dim objCategoryLanguageController As New CategoryLanguageController
                objCategoryLanguageController.CategoryLanguageDelete(itemId)
            End If
            GoBack()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ' True when the entry is one of the category's, and the category one of this module's
    Private Function EntryBelongsHere() As Boolean
        ' Reloads the entry from the store on each call instead of trusting the values posted in
        ' the form.
        Dim objCategoryLanguageInfo As CategoryLanguageInfo = (New CategoryLanguageController).CategoryLanguageGet(itemId)
        ' Example: ItemId=7 with cid=3 fails if entry 7 has CategoryID 5, or if category 3 is not
        ' found for this ModuleId.
        Return Not objCategoryLanguageInfo Is Nothing AndAlso objCategoryLanguageInfo.CategoryID = cid AndAlso Not (New CategoryController).Get(cid, ModuleId) Is Nothing
    End Function

    Private Sub GoBack()
        ' Returns to the EditCategory control, passing cid as its ItemID so the parent category
        ' reopens; True ends the current response.
        Response.Redirect(NavigateURL(TabId, "EditCategory", "ItemID=" + cid.ToString, "mid=" & ModuleId.ToString), True)
    End Sub

    Protected ReadOnly Property ContentManagementRoles() As String
        Get
            ' Checks for Nothing first, so a missing setting and an empty one both give "".
            If Not Me.Settings("ContentManagementRoles") Is Nothing AndAlso CStr(Me.Settings("ContentManagementRoles")) <> "" Then
                Return CType(Me.Settings("ContentManagementRoles"), String)
            Else
                Return ""
            End If
        End Get
    End Property

End Class
