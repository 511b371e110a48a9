' Keeps a category's view and add role lists as two semicolon-bounded strings and shows them in a
' permissions grid with two columns. The Category setter fills both strings on the first request
' only, and view state carries them across postbacks. GetPermission reads a grid cell from the
' strings, while UpdatePermission writes a cell's change back into them. GetViewPermission and
' GetAddPermission first push the grid's pending state through UpdatePermission, then return each
' list without its leading semicolon.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports DotNetNuke
Imports DotNetNuke.Services
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports DotNetNuke.Security.Permissions
Imports DotNetNuke.Security.Permissions.Controls
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Entities.Users


''' <summary>
''' Grid for a category's roles only: the rows come from roles, and the two columns come from
''' GetPermissions rather than from stored permission records.
''' </summary>
Public Class CategoryPermissionsGrid
    Inherits PermissionsGrid

    Private _Category As CategoryInfo
    Public Overrides Sub GenerateDataGrid()
    End Sub
    ''' <summary>
    ''' Role names wrapped in semicolons on both sides, e.g. ";Admins;Editors;", or "" when no role
    ''' is set, so that a ";name;" search matches whole names only.
    ''' </summary>
    Private ViewPermissions As String = ""
    Private AddPermissions As String = ""

    Public Property Category() As CategoryInfo
        Get
            Return _Category
        End Get
        Set(ByVal value As CategoryInfo)
            _Category = value

            ' Only on the first request: on a postback, LoadViewState has already restored the
            ' strings and may hold edits, so they must not be overwritten.
            If Page.IsPostBack = False Then
                ViewPermissions = ""
                AddPermissions = ""
                If _Category IsNot Nothing Then
                    ' Wraps the stored list in semicolons, e.g. "Admins;Editors" or
                    ' ";Admins;Editors" both become ";Admins;Editors;"; an empty list stays "".
                    If _Category.ViewRoles <> "" Then
                        If _Category.ViewRoles.StartsWith(";") = False Then
                            ViewPermissions = ";" & _Category.ViewRoles
                        Else
                            ViewPermissions = _Category.ViewRoles
                        End If

                        If _Category.ViewRoles.EndsWith(";") = False Then
                            ViewPermissions = ViewPermissions & ";"
                        End If
                    End If

                    If _Category.AddRoles <> "" Then
                        If _Category.AddRoles.StartsWith(";") = False Then
                            AddPermissions = ";" & _Category.AddRoles
                        Else
                            AddPermissions = _Category.AddRoles
                        End If

                        If _Category.AddRoles.EndsWith(";") = False Then
                            AddPermissions = AddPermissions & ";"
                        End If
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Every role cell is editable.
    ''' </summary>
    Protected Overrides Function GetEnabled(ByVal objPerm As DotNetNuke.Security.Permissions.PermissionInfo, ByVal role As DotNetNuke.Security.Roles.RoleInfo, ByVal column As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Function GetUsers() As System.Collections.ArrayList
        Return Nothing
    End Function

    Protected Overrides Function GetEnabled(ByVal objPerm As DotNetNuke.Security.Permissions.PermissionInfo, ByVal user As DotNetNuke.Entities.Users.UserInfo, ByVal column As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' PermissionID 1 is the view column, and any other ID is the add column. A role is checked
    ''' when ";role;" occurs in that list, e.g. "Admins" is found in ";Admins;Editors;" but "Admin"
    ''' is not.
    ''' </summary>
    Protected Overrides Function GetPermission(ByVal objPerm As DotNetNuke.Security.Permissions.PermissionInfo, ByVal role As DotNetNuke.Security.Roles.RoleInfo, ByVal column As Integer) As Boolean
        If objPerm.PermissionID = 1 Then
            If ViewPermissions = "" Then
                Return False
            Else
                If ViewPermissions.IndexOf(";" & role.RoleName & ";") >= 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            If AddPermissions = "" Then
                Return False
            Else
                If AddPermissions.IndexOf(";" & role.RoleName & ";") >= 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the two grid columns in memory: ID 1 for viewing and ID 2 for adding. These IDs are
    ''' what GetPermission and UpdatePermission branch on.
    ''' </summary>
    Protected Overrides Function GetPermissions() As System.Collections.ArrayList
        Dim objList As New ArrayList
        Dim perminfo As New PermissionInfo
        perminfo.PermissionID = 1
        perminfo.PermissionKey = "ViewArticle"
        perminfo.PermissionName = Localization.GetString("ViewArticle.Permission", pubModule.GetSharedResourceFile)
        ' When the localized text starts with "[L]", the first three characters are dropped, so
        ' "[L]View" shows as "View".
        If perminfo.PermissionName.StartsWith("[L]") Then
            perminfo.PermissionName = perminfo.PermissionName.Substring(3, perminfo.PermissionName.Length - 3)
        End If
        ' -1 marks these columns as belonging to no module definition.
        perminfo.ModuleDefID = -1
        objList.Add(perminfo)

        perminfo = New PermissionInfo
        perminfo.PermissionID = 2
        perminfo.PermissionKey = "AddArticle"
        perminfo.PermissionName = Localization.GetString("AddArticle.Permission", pubModule.GetSharedResourceFile)
        If perminfo.PermissionName.StartsWith("[L]") Then
            perminfo.PermissionName = perminfo.PermissionName.Substring(3, perminfo.PermissionName.Length - 3)
        End If
        perminfo.ModuleDefID = -1
        objList.Add(perminfo)


        Return objList
    End Function

    ''' <summary>
    ''' The saved state is the three-slot array that SaveViewState builds: the base grid state, the
    ''' view list and the add list, in that order.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        If savedState Is Nothing Then
            Return
        End If

        Dim myState() As Object = CType(savedState, Object())
        If myState(0) IsNot Nothing Then
            MyBase.LoadViewState(myState(0))
        End If
        ViewPermissions = CStr(myState(1))
        AddPermissions = CStr(myState(2))
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Dim myState(2) As Object
        myState(0) = MyBase.SaveViewState
        myState(1) = ViewPermissions
        myState(2) = AddPermissions

        Return myState
    End Function

    ''' <summary>
    ''' The role name is resolved from the role ID when the role exists. IDs -1 and -3, which have
    ''' no role record, are mapped to the fixed names that the lists store for them, so the ";name;"
    ''' search matches.
    ''' </summary>
    Protected Overrides Sub UpdatePermission(ByVal permission As PermissionInfo, ByVal roleid As Integer, ByVal roleName As String, ByVal allowAccess As Boolean)
        Dim objCntrlRole As New RoleController()
        Dim objRole As RoleInfo = objCntrlRole.GetRole(roleid, Me.PortalId)
        Dim newRoleName As String = roleName
        If Not objRole Is Nothing Then
            newRoleName = objRole.RoleName
        Else
            If roleid = Integer.Parse("-1") Then
                newRoleName = "All Users"
            ElseIf roleid = Integer.Parse("-3") Then
                newRoleName = "Unauthenticated Users"
            End If
        End If
        roleName = newRoleName

        If permission.PermissionID = 1 Then '' view permissions
            If ViewPermissions.IndexOf(";" & roleName & ";") >= 0 Then
                If allowAccess = False Then
                    ' Removal keeps the list bounded, e.g. ";A;B;" minus B gives ";A;". Removing
                    ' the last role leaves ";", which is turned back into "" so that empty keeps
                    ' one form.
                    ViewPermissions = ViewPermissions.Replace(";" & roleName & ";", ";")

                    If ViewPermissions = ";" Then
                        ViewPermissions = ""
                    End If
                End If
            Else
                ' Appending relies on the list already ending in ";", e.g. ";A;" plus C gives
                ' ";A;C;", while an empty list becomes ";C;".
                If allowAccess = True Then
                    If ViewPermissions = "" Then
                        ViewPermissions = ";" & roleName & ";"
                    Else
                        ViewPermissions = ViewPermissions & roleName & ";"
                    End If

                End If
            End If
        Else
            If AddPermissions.IndexOf(";" & roleName & ";") >= 0 Then
                If allowAccess = False Then
                    AddPermissions = AddPermissions.Replace(";" & roleName & ";", ";")

                    If AddPermissions = ";" Then
                        AddPermissions = ""
                    End If
                End If
            Else
                If allowAccess = True Then
                    If AddPermissions = "" Then
                        AddPermissions = ";" & roleName & ";"
                    Else
                        AddPermissions = AddPermissions & roleName & ";"
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Calls the base grid's UpdatePermissions first, so current grid changes reach the list
    ''' through UpdatePermission. It then drops only the leading semicolon, e.g. ";A;C;" is returned
    ''' as "A;C;".
    ''' </summary>
    Public Function GetViewPermission() As String
        UpdatePermissions()
        If ViewPermissions <> "" Then
            ViewPermissions = ViewPermissions.Substring(1, ViewPermissions.Length - 1)
        End If
        Return ViewPermissions
    End Function


    ''' <summary>
    ''' Works the same way as GetViewPermission but for the add column, e.g. ";Editors;" is returned
    ''' as "Editors;".
    ''' </summary>
    Public Function GetAddPermission() As String
        UpdatePermissions()
        If AddPermissions <> "" Then
            AddPermissions = AddPermissions.Substring(1, AddPermissions.Length - 1)
        End If
        Return AddPermissions
    End Function
End Class
