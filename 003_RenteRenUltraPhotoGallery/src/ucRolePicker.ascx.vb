' Role picker that lists the portal's role names as checkboxes, optionally followed by "All
' Users", and exposes the selection as a comma-separated Roles string. BindData fills the list
' once and pre-checks the names found in DefaultRoles. The Roles setter binds on demand, checks
' the matching boxes and puts any leftover names into the users box. The getter reverses this,
' joining the checked names with the typed user names. Page_Load sets the users panel's visibility
' from the SetPermissionByUser setting on every request, and both the getter and the setter depend
' on it.
Imports DotNetNuke.Security.Roles
Imports DotNetNuke
Imports System.Web.UI.WebControls

Public MustInherit Class ucRolePicker
    Inherits GlbControlBase

    Protected rptRoles As Global.System.Web.UI.WebControls.DataList
    Protected lblUsers As Global.System.Web.UI.WebControls.Label
    Protected pnlUsers As Global.System.Web.UI.WebControls.Panel
    Protected txtUsers As Global.System.Web.UI.WebControls.TextBox

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' The surrounding commas let a name be matched as ",name," without partial hits: "admin" is
    ''' not found inside ",administrators,".
    ''' </summary>
    Public Shared DEFAULT_ROLES As String = ",administrators,"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            BindData()
        End If
        ' This runs on postbacks as well, so the users panel follows the current setting each
        ' time.
        If Me(UPGSettingKey_Boolean.SetPermissionByUser.ToString()) = "True" Then
            pnlUsers.Visible = True
            lblUsers.Text = Localize("SetPermissionByUser")
        Else
            pnlUsers.Visible = False
        End If
    End Sub

    Public Property Roles() As String
        Get

            Dim sb As String = ""
            Dim chkPermission As CheckBox
            ' Each checkbox's text is used as the role name, in the order the list shows them.
            For n As Integer = 0 To rptRoles.Items.Count - 1
                chkPermission = CType(rptRoles.Items(n).FindControl("chkPermission"), CheckBox)
                If chkPermission.Checked Then
                    sb &= chkPermission.Text & ","
                End If
            Next

            If pnlUsers.Visible Then
                ' Typed names are joined after a single ", " to "," replacement: "ann, bob"
                ' becomes "ann,bob".
                sb &= txtUsers.Text.Replace(", ", ",")
            End If

            ' One trailing comma is trimmed, so checking only Admins with no users gives "Admins".
            If sb.EndsWith(",") Then
                sb = sb.Substring(0, sb.Length - 1)
            End If

            Return sb

        End Get
        Set(ByVal value As String)

            ' The setter can run before Page_Load has bound the list, so it binds here if needed.
            ' Any defaults pre-checked by BindData are then overwritten by the loop below.
            If rptRoles.Items.Count <= 0 Then
                BindData()
            End If

            ' Matching here is case-sensitive, unlike BindData. With "Admins,ann", checking Admins
            ' removes ",Admins," and leaves ",ann,", and txtUsers becomes "ann".
            Dim roleList As String = "," & value & ","

            Dim chkPermission As CheckBox
            For n As Integer = 0 To rptRoles.Items.Count - 1
                chkPermission = CType(rptRoles.Items(n).FindControl("chkPermission"), CheckBox)
                If roleList.IndexOf("," & chkPermission.Text & ",") >= 0 Then
                    chkPermission.Checked = True
                    roleList = roleList.Replace("," & chkPermission.Text & ",", ",")
                Else
                    chkPermission.Checked = False
                End If
            Next

            If pnlUsers.Visible Then
                ' A length of more than 2 means some text remains between the two wrapping commas.
                ' Otherwise the users box is left unchanged.
                If roleList.Length > 2 Then
                    txtUsers.Text = roleList.Substring(1, roleList.Length - 2)
                End If
            End If

        End Set
    End Property

    ' default to administrators
    Private _defaultRoles As String = ucRolePicker.DEFAULT_ROLES
    ''' <summary>
    ''' The setter wraps the value in commas: "Registered Users" is stored as ",Registered Users,".
    ''' </summary>
    Public Property DefaultRoles() As String
        Get
            Return _defaultRoles
        End Get
        Set(ByVal value As String)
            _defaultRoles = value
            If Not _defaultRoles.StartsWith(",") Then
                _defaultRoles = "," & _defaultRoles
            End If
            If Not _defaultRoles.EndsWith(",") Then
                _defaultRoles &= ","
            End If
        End Set
    End Property

    Private _displayAllUsers As Boolean = False
    Public Property DisplayAllUsers() As Boolean
        Get
            Return _displayAllUsers
        End Get
        Set(ByVal value As Boolean)
            _displayAllUsers = value
        End Set
    End Property

    ''' <summary>
    ''' The early return keeps the list from being bound twice, so checkbox states are not reset.
    ''' Roles come from the current portal, "All Users" is appended last only when DisplayAllUsers
    ''' is true, and default roles are matched ignoring case.
    ''' </summary>
    Private Sub BindData()
        If rptRoles.Items.Count > 0 Then
            Return
        End If
        Dim objRoleController As New RoleController()
        Dim aryRoles() As String = objRoleController.GetRoleNames(PortalId)
        If DisplayAllUsers Then
            Dim lst As New ArrayList(aryRoles)
            lst.Add("All Users")
            aryRoles = lst.ToArray(GetType(String))
        End If
        rptRoles.DataSource = aryRoles
        rptRoles.DataBind()

        Dim chkPermission As CheckBox
        For n As Integer = 0 To rptRoles.Items.Count - 1
            chkPermission = CType(rptRoles.Items(n).FindControl("chkPermission"), CheckBox)
            If DefaultRoles.ToLower().IndexOf("," & chkPermission.Text.ToLower() & ",") >= 0 Then
                chkPermission.Checked = True
            End If
        Next
    End Sub


End Class
