' Works out what the current user may do with articles in one module. It combines the module's own
' permission flags with role and user lists kept in module settings, and lets anyone with the
' module's edit rights do everything. The constructor computes the flags once, and the CanEdit,
' CanView and CanApprove checks then combine them with the article's author and its view roles.
' Shared helpers register the six article permission keys for the module definition. They also
' move the settings-based role and user lists into real module permissions, deleting each setting
' once it is handled. The factory class builds an instance only for modules whose friendly name is
' "dnnarticle".
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Services
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules.Definitions
Imports DotNetNuke.Security
Imports DotNetNuke.Security.Permissions
Imports DotNetNuke.Security.Permissions.Controls
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Modules
Imports System.Collections



''' <summary>
''' Per-request snapshot of one user's rights in one module. The constructor reads everything once,
''' so later changes to roles or settings are not seen by an existing instance.
''' </summary>
Public Class DNNArticlePermission
    Public Sub New(ByVal minf As ModuleInfo, ByVal Settings As Hashtable)
        moduleinf = minf
        ' With no current user, UserID is the null integer, and the settings user lists below are
        ' not consulted.
        CurrentUser = UserController.GetCurrentUserInfo
        If CurrentUser IsNot Nothing Then
            UserID = CurrentUser.UserID
        Else
            UserID = Null.NullInteger
        End If
        IsEditable = PortalSecurity.IsInRoles(minf.AuthorizedEditRoles)
        _Settings = Settings


        Dim ObjMod As ModulePermissionCollection
        Dim ObjCont As New ModulePermissionController

        ObjMod = minf.ModulePermissions()

        ' Flags from the module's own permission grid. The settings lists below can only add
        ' rights to them, never remove any.
        _CanAddArticle = ModulePermissionController.HasModulePermission(ObjMod, PER_ADDARTICLE)
        _CanEditArticle = ModulePermissionController.HasModulePermission(ObjMod, PER_EDITARTICLE)
        _CanApproveArticle = ModulePermissionController.HasModulePermission(ObjMod, PER_APPROVEARTICLE)
        _CanViewAttachement = ModulePermissionController.HasModulePermission(ObjMod, PER_VIEWATTACHMENT)
        _CanAddAttachement = ModulePermissionController.HasModulePermission(ObjMod, PER_ADDATTACHMENT)
        _IsAutohrozedAuthor = ModulePermissionController.HasModulePermission(ObjMod, PER_AUTOHORIZEDAUTHOR)

        ' The "ApproveRoles" setting is checked as a role list with IsInRoles. The "ApproveUsers"
        ' setting is searched for " <id>;", e.g. user 40 is found in " 12; 40;".
        Dim Approveusers As String = CType(Settings("ApproveRoles"), String)
        Dim ApproveRoles As String = CType(Settings("ApproveUsers"), String)
        Dim canapprove As Boolean = PortalSecurity.IsInRoles(Approveusers)
        If Not ApproveRoles Is Nothing And Not Null.IsNull(UserID) Then
            canapprove = canapprove Or ApproveRoles.IndexOf(" " & UserID & ";") >= 0
        End If
        _CanApproveArticle = _CanApproveArticle Or canapprove

        ' Works the same way for adding: the role list comes from "AddRoles" and the user ID
        ' search from "AddUsers".
        Dim addusers As String = CType(Settings("AddRoles"), String)
        Dim addroles As String = CType(Settings("AddUsers"), String)
        Dim canadd As Boolean = PortalSecurity.IsInRoles(addusers)
        If Not addroles Is Nothing And Not Null.IsNull(UserID) Then
            canadd = canadd Or addroles.IndexOf(" " & UserID & ";") >= 0
        End If
        _CanAddArticle = _CanAddArticle Or canadd

        ' Attachment viewing has only a role list in settings, with no per-user list.
        Dim viewfiles As String = CType(Settings("FileViewRoles"), String)
        Dim canview As Boolean = PortalSecurity.IsInRoles(viewfiles)
        _CanViewAttachement = _CanViewAttachement Or canview


        ' AuthorCanEdit stays True unless the setting holds a non-blank value, which is then
        ' converted to Boolean.
        If CType(Settings("AuthorCanEdit"), String) <> "" Then
            _AuthorCanEdit = CType(Settings("AuthorCanEdit"), Boolean)
        End If

        ' Keeps the module's permission entries for three keys as strings, returned as they stand
        ' by the Get...Permissions functions further down.
        _AddArticlePermission = ObjCont.GetModulePermissionsByModuleID(minf, PER_ADDARTICLE)
        _ApproveArticlePermission = ObjCont.GetModulePermissionsByModuleID(minf, PER_APPROVEARTICLE)
        _AuthorPermission = ObjCont.GetModulePermissionsByModuleID(minf, PER_AUTOHORIZEDAUTHOR)

    End Sub
    Private CurrentUser As DotNetNuke.Entities.Users.UserInfo
    Private UserID As Integer
    Private IsEditable As Boolean
    Private moduleinf As ModuleInfo
    Private _CanAddArticle As Boolean
    Private _CanEditArticle As Boolean
    Private _CanApproveArticle As Boolean
    Private _CanViewAttachement As Boolean
    Private _CanAddAttachement As Boolean
    Private _IsAutohrozedAuthor As Boolean
    ''' <summary>
    ''' Default True, so authors with add rights may edit their own articles unless a setting turns
    ''' this off.
    ''' </summary>
    Private _AuthorCanEdit As Boolean = True
    Private _Settings As Collections.Hashtable

    Public Function CanEdit(ByVal uid As Integer, ByVal obj As CategoryInfo) As Boolean
        ' uid is the article's author. Editors and approvers may edit any article. An author may
        ' edit their own article either with add rights while AuthorCanEdit holds, or as an
        ' authorized author. For example, author 7 viewing as user 7 with only add rights and
        ' AuthorCanEdit False gets False.
        CanEdit = CanEditArticle Or CanApproveArticle Or (CanAddArticle And uid = UserID And _AuthorCanEdit) Or (uid = UserID And IsAutohrozedAuthor)
    End Function
    ''' <summary>
    ''' A null ID, or an ID with no article in this module, falls back to the general edit right.
    ''' Otherwise the author check above decides.
    ''' </summary>
    Public Function CanEdit(ByVal articleid As Integer) As Boolean
        If Not Null.IsNull(articleid) Then
            Dim cntr As New DNNArticleController
            Dim artcile As DNNArticleInfo = cntr.GetDNNArticle(moduleinf.ModuleID, articleid)
            If Not artcile Is Nothing Then
                Return CanEdit(artcile.CreatedByUser, Nothing)
            End If
        End If
        Return CanEditArticle
    End Function
    ''' <summary>
    ''' An article's own view roles take precedence. Otherwise the ViewRoles strings of its assigned
    ''' categories and of its main category are joined, e.g. "A;" and "B;" give "A;B;", and the user
    ''' must be in one of them. No roles anywhere means open. A missing article gives False, and a
    ''' null ID gives True.
    ''' </summary>
    Public Function CanView(ByVal articleid As Integer) As Boolean
        If Not Null.IsNull(articleid) Then
            Dim cntr As New DNNArticleController
            Dim artcile As DNNArticleInfo = cntr.GetDNNArticle(moduleinf.ModuleID, articleid)
            If Not artcile Is Nothing Then
                If artcile.ViewRoles <> "" Then
                    Return PortalSecurity.IsInRoles(artcile.ViewRoles)
                Else
                    Dim assignedcntr As New ArticleAssignedCategoriesController
                    Dim cateinfos As List(Of CategoryInfo) = assignedcntr.GetArticleCategoriesByArticleID(articleid)

                    Dim catecntr As New CategoryController
                    Dim cate As CategoryInfo = catecntr.Get(artcile.CategoryID, moduleinf.ModuleID)
                    If Not cate Is Nothing Then
                        cateinfos.Add(cate)
                    End If
                    Dim roles As String = ""
                    For Each aa As CategoryInfo In cateinfos
                        roles = roles & aa.ViewRoles
                    Next
                    If roles <> "" Then
                        If PortalSecurity.IsInRoles(roles) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Approvers may approve any article, and authorized authors may also approve their own (uid is
    ''' the author).
    ''' </summary>
    Public Function CanApprove(ByVal uid As Integer, ByVal obj As CategoryInfo) As Boolean
        CanApprove = CanApproveArticle Or (uid = UserID And IsAutohrozedAuthor)
    End Function
    ''' <summary>
    ''' A null ID or a missing article falls back to the general approve right.
    ''' </summary>
    Public Function CanApprove(ByVal articleid As Integer) As Boolean
        If Not Null.IsNull(articleid) Then
            Dim cntr As New DNNArticleController
            Dim artcile As DNNArticleInfo = cntr.GetDNNArticle(moduleinf.ModuleID, articleid)
            If Not artcile Is Nothing Then
                Return CanApprove(artcile.CreatedByUser, Nothing)
            End If
        End If
        Return CanApproveArticle
    End Function

    Public ReadOnly Property CurrentUserID() As Integer
        Get
            Return UserID
        End Get
    End Property

    ''' <summary>
    ''' Each of these rights is also granted to anyone in the module's edit roles.
    ''' </summary>
    Public ReadOnly Property CanAddArticle() As Boolean
        Get
            Return _CanAddArticle Or IsEditable
        End Get
    End Property


    Public ReadOnly Property CanEditArticle() As Boolean
        Get
            Return _CanEditArticle Or IsEditable
        End Get
    End Property


    Public ReadOnly Property CanApproveArticle() As Boolean
        Get
            Return _CanApproveArticle Or IsEditable
        End Get
    End Property

    Public ReadOnly Property CanViewAttachement() As Boolean
        Get
            Return _CanViewAttachement Or IsEditable
        End Get
    End Property

    Public ReadOnly Property CanAddAttachement() As Boolean
        Get
            Return _CanAddAttachement Or IsEditable
        End Get
    End Property

    Public ReadOnly Property IsAutohrozedAuthor() As Boolean
        Get
            Return _IsAutohrozedAuthor Or IsEditable
        End Get
    End Property

    ''' <summary>
    ''' Looks up the desktop module and the module definition both named "DNNArticle", then
    ''' registers each article permission key under the shared code. It throws if either lookup
    ''' returns nothing.
    ''' </summary>
    Public Shared Sub InitPermission()
        Dim objDesktopModuleController As New DesktopModuleController

        Dim objDesktopModule As DesktopModuleInfo = objDesktopModuleController.GetDesktopModuleByModuleName("DNNArticle")
        Dim objModuleDefinitionController As New ModuleDefinitionController
        Dim objModuleDefinition As ModuleDefinitionInfo = objModuleDefinitionController.GetModuleDefinitionByName(objDesktopModule.DesktopModuleID, "DNNArticle")
        AddPermission(objModuleDefinition.ModuleDefID, PERMISSIONCODE, PER_ADDARTICLE, "Add Aritcle")
        AddPermission(objModuleDefinition.ModuleDefID, PERMISSIONCODE, PER_EDITARTICLE, "Edit Aritcle")
        AddPermission(objModuleDefinition.ModuleDefID, PERMISSIONCODE, PER_APPROVEARTICLE, "Approve Aritcle")
        AddPermission(objModuleDefinition.ModuleDefID, PERMISSIONCODE, PER_VIEWATTACHMENT, "View Attachment")

        AddPermission(objModuleDefinition.ModuleDefID, PERMISSIONCODE, PER_ADDATTACHMENT, "Add Attachment")
        AddPermission(objModuleDefinition.ModuleDefID, PERMISSIONCODE, PER_AUTOHORIZEDAUTHOR, "Authorized Author")

    End Sub
    ''' <summary>
    ''' Adds a permission only when none exists yet for the code and key, so repeated calls are
    ''' harmless. A failure while adding is caught and ignored, so registration continues with the
    ''' next key.
    ''' </summary>
    Private Shared Sub AddPermission(ByVal mdefid As Integer, ByVal code As String, ByVal key As String, ByVal name As String)
        Dim objPermissionController As New PermissionController

        If objPermissionController.GetPermissionByCodeAndKey(code, key).Count = 0 Then
            Try
                Dim newPermission As New PermissionInfo
                newPermission.ModuleDefID = mdefid
                newPermission.PermissionCode = code
                newPermission.PermissionKey = key
                newPermission.PermissionName = name
                objPermissionController.AddPermission(newPermission)
            Catch ex As Exception
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Moves the settings-based lists into module permissions. The role lists are handled first,
    ''' then the user ID lists, and each setting is deleted once it has been read.
    ''' </summary>
    Public Shared Sub UpdatePermissions(ByVal portalid As Integer, ByVal moduleid As Integer)
        UpdateRolePermission(portalid, moduleid, "AddRoles", DNNArticlePermission.PERMISSIONCODE, PER_ADDARTICLE)
        UpdateRolePermission(portalid, moduleid, "ApproveRoles", DNNArticlePermission.PERMISSIONCODE, PER_APPROVEARTICLE)
        UpdateRolePermission(portalid, moduleid, "FileViewRoles", DNNArticlePermission.PERMISSIONCODE, PER_VIEWATTACHMENT)

        UpdateUserPermission(portalid, moduleid, "AddUsers", DNNArticlePermission.PERMISSIONCODE, PER_ADDARTICLE)
        UpdateUserPermission(portalid, moduleid, "ApproveUsers", DNNArticlePermission.PERMISSIONCODE, PER_APPROVEARTICLE)
    End Sub
    ''' <summary>
    ''' Splits the setting on ";" and skips blank entries. "All Users" becomes role ID -1, while
    ''' other names are looked up in the portal and skipped when unknown. The code and name are
    ''' passed straight on as the permission's code and key.
    ''' </summary>
    Private Shared Sub UpdateRolePermission(ByVal portalid As Integer, ByVal moduleid As Integer, ByVal SettingKey As String, ByVal code As String, ByVal name As String)
        Dim objModuleController As New ModuleController
        Dim objRoleController As New RoleController
        Dim objPermissionController As PermissionController
        Dim Settings As Hashtable = objModuleController.GetModuleSettings(moduleid)
        objPermissionController = New PermissionController
        If Not Settings(SettingKey) Is Nothing Then
            If CType(Settings(SettingKey), String) <> "" Then
                Dim PermissionArray As ArrayList = objPermissionController.GetPermissionByCodeAndKey(code, name)
                ' When the permission key is not registered, no entries are added, but the setting
                ' is still deleted below.
                If PermissionArray.Count > 0 Then
                    Dim objModulePermissionController As New ModulePermissionController
                    Dim roles As String = CType(Settings(SettingKey), String)
                    Dim rolelist() As String = roles.Split(";".ToCharArray)
                    For Each role As String In rolelist
                        If role <> "" Then
                            If role.Trim <> "" Then
                                If role = "All Users" Then
                                    Dim objModulePermission As New ModulePermissionInfo
                                    objModulePermission.ModuleID = moduleid
                                    objModulePermission.AllowAccess = True
                                    objModulePermission.PermissionID = CType(PermissionArray(0), PermissionInfo).PermissionID
                                    objModulePermission.RoleID = -1
                                    objModulePermissionController.AddModulePermission(objModulePermission)

                                Else
                                    Dim objRoleInfo As RoleInfo = objRoleController.GetRoleByName(portalid, role)
                                    If Not objRoleInfo Is Nothing Then
                                        Dim objModulePermission As New ModulePermissionInfo
                                        objModulePermission.ModuleID = moduleid
                                        objModulePermission.AllowAccess = True
                                        objModulePermission.PermissionID = CType(PermissionArray(0), PermissionInfo).PermissionID
                                        objModulePermission.RoleID = objRoleInfo.RoleID
                                        objModulePermissionController.AddModulePermission(objModulePermission)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                objModuleController.DeleteModuleSetting(moduleid, SettingKey)
            Else
                objModuleController.DeleteModuleSetting(moduleid, SettingKey)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Entries are read as user IDs. Integer.Parse accepts the leading space, so " 12; 40;" gives
    ''' users 12 and 40, and the trailing empty entry is skipped. A non-numeric entry throws before
    ''' the setting is deleted.
    ''' </summary>
    Private Shared Sub UpdateUserPermission(ByVal portalid As Integer, ByVal moduleid As Integer, ByVal SettingKey As String, ByVal code As String, ByVal name As String)
        Dim objModuleController As New ModuleController
        Dim Settings As Hashtable = objModuleController.GetModuleSettings(moduleid)
        Dim objPermissionController As New PermissionController

        If Not Settings(SettingKey) Is Nothing Then
            If CType(Settings(SettingKey), String) <> "" Then
                Dim PermissionArray As ArrayList = objPermissionController.GetPermissionByCodeAndKey(code, name)
                If PermissionArray.Count > 0 Then
                    Dim objModulePermissionController As New ModulePermissionController
                    Dim roles As String = CType(Settings(SettingKey), String)
                    Dim rolelist() As String = roles.Split(";".ToCharArray)
                    For Each role As String In rolelist
                        If role <> "" Then
                            If role.Trim <> "" Then
                                Dim objModulePermission As New ModulePermissionInfo
                                objModulePermission.ModuleID = moduleid
                                objModulePermission.AllowAccess = True
                                objModulePermission.PermissionID = CType(PermissionArray(0), PermissionInfo).PermissionID
                                objModulePermission.UserID = Integer.Parse(role)
                                objModulePermissionController.AddModulePermission(objModulePermission)
                            End If
                        End If
                    Next
                End If
                objModuleController.DeleteModuleSetting(moduleid, SettingKey)
            Else
                objModuleController.DeleteModuleSetting(moduleid, SettingKey)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the add-article permission entries captured by the constructor.
    ''' </summary>
    Public Function GetAddPermissions() As String
        Return _AddArticlePermission
    End Function
    Public Function GetApprovePermissions() As String
        Return _ApproveArticlePermission
    End Function
    Public Function GetAuthorizedAuthorPermissions() As String
        Return _AuthorPermission
    End Function
    ''' <summary>
    ''' Permission keys stored under PERMISSIONCODE. They must match what InitPermission registered
    ''' for the checks in the constructor to find them.
    ''' </summary>
    Public Const PER_VIEWARTICLE As String = "VIEWARTICLE"
    Public Const PER_ADDARTICLE As String = "ADDARTICLE"
    Public Const PER_EDITARTICLE As String = "EDITARTICLE"
    Public Const PER_APPROVEARTICLE As String = "APPROVEARTICLE"
    Public Const PER_VIEWATTACHMENT As String = "VIEWATTACHMENT"
    Public Const PER_ADDATTACHMENT As String = "ADDATTACHMENT"
    Public Const PER_AUTOHORIZEDAUTHOR As String = "AUTOHORIZEDAUTHOR"
    Public Const PERMISSIONCODE As String = "MODULE_DNNArticle"
    Private _AddArticlePermission As String
    Private _ApproveArticlePermission As String
    Private _AuthorPermission As String
End Class
Public Class DNNArticlePermissionController
    ''' <summary>
    ''' Loads the module without a tab and returns Nothing when the module is missing or its
    ''' friendly name is not "dnnarticle", compared case-insensitively.
    ''' </summary>
    Public Shared Function CreateDNNArticlePermission(ByVal moduleid As Integer) As DNNArticlePermission
        Dim objModuleController As New ModuleController
        Dim objModule As ModuleInfo = objModuleController.GetModule(moduleid, Null.NullInteger, False)
        If objModule Is Nothing Then
            Return Nothing
        ElseIf objModule.FriendlyName.ToLower = "dnnarticle" Then
            Return New DNNArticlePermission(objModule, objModuleController.GetModuleSettings(moduleid))
        Else
            Return Nothing
        End If
    End Function

End Class
