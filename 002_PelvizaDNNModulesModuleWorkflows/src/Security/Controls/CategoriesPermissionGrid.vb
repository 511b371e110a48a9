Imports DotNetNuke.Security.Roles
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security

Namespace Security.Controls

    ''' <summary>
    ''' The roles of the portal, each with a box giving it access to the category (CatID); the
    ''' checked roles are the category's Permissions.
    ''' </summary>
    Public Class CategoriesPermissionGrid
        Inherits CompositeControl

        ''' <summary>
        ''' Holds one box per portal role: the item's Text is the role name and its Value is the
        ''' RoleID as text, which Permissions and OnPreRender both rely on.
        ''' </summary>
        Private _Roles As CheckBoxList

        Public Property CatID() As String
            Get
                Return CStr(ViewState("CatID"))
            End Get
            Set(ByVal value As String)
                ' Only a different category clears Bound, so the next OnPreRender checks the boxes
                ' from that category's stored roles; setting the same id keeps the user's checks.
                If value <> CatID Then
                    ViewState("CatID") = value
                    ViewState("Bound") = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Builds a new CategoriesPermissionInfo for each checked box, with AllowAccess left at its
        ''' default True; unchecked roles are left out, so no checks give an empty list.
        ''' </summary>
        Public ReadOnly Property Permissions() As List(Of CategoriesPermissionInfo)
            Get
                EnsureChildControls()
                Dim result As New List(Of CategoriesPermissionInfo)
                For Each item As ListItem In _Roles.Items
                    If item.Selected Then
                        Dim permission As New CategoriesPermissionInfo
                        permission.RoleID = CInt(item.Value)
                        permission.RoleName = item.Text
                        result.Add(permission)
                    End If
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the role list from the current portal each time child controls are created.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            _Roles = New CheckBoxList
            _Roles.ID = "chkRoles"
            Dim portalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings()
            For Each role As RoleInfo In New RoleController().GetPortalRoles(portalSettings.PortalId)
                _Roles.Items.Add(New ListItem(role.RoleName, role.RoleID.ToString))
            Next
            Controls.Add(_Roles)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            EnsureChildControls()
            Dim categoryId As Integer
            ' Loads the stored roles once per category. For example, with CatID "5" the first
            ' render checks category 5's roles and sets Bound, and later postbacks keep what the
            ' user checked; a CatID that is not a number leaves the boxes as they are.
            If ViewState("Bound") Is Nothing AndAlso Integer.TryParse(CatID, categoryId) Then
                Dim granted As List(Of CategoriesPermissionInfo) = New CategoriesPermissionsController().GetCategoriesPermissions(categoryId)
                For Each item As ListItem In _Roles.Items
                    ' A role is checked only when an entry with its RoleID grants access; entries
                    ' with AllowAccess False are ignored.
                    item.Selected = granted.Exists(Function(p) p.AllowAccess AndAlso p.RoleID.ToString = item.Value)
                Next
                ViewState("Bound") = True
            End If
        End Sub

    End Class

End Namespace
