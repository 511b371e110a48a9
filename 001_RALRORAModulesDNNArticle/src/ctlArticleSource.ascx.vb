' Lets an editor choose where articles come from: a portal, then either one module with category
' filters (any of, all of, excluded) or several modules at once. GetData must run first. It binds
' the portals, then the modules for the chosen portal, then the categories for the chosen module,
' restoring each choice from the saved settings in that order. The change handlers repeat the
' later steps when the portal or module changes, and the MultiModules check box decides which
' group of lists is shown. Callers read the choices back as strings through the read-only
' properties.
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Partial Class ctlArticleSource
    Inherits Framework.UserControlBase

#Region " My Private Members "

    ''' <summary>
    ''' Resource file name passed to every localization lookup in this control.
    ''' </summary>
    Private Myfilename As String = "ctlArticleSource.ascx"

#End Region

    ''' <summary>
    ''' Runs on every load, including postbacks, so labels and help texts always follow the current
    ''' resource file.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.dshSource.Text = Services.Localization.Localization.GetString("dshSource.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lblOrCategory.Text = Services.Localization.Localization.GetString("lblCategory.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lblOrCategory.HelpText = Services.Localization.Localization.GetString("lblCategory.Help", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbModule.Text = Services.Localization.Localization.GetString("lbModule.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbModule.HelpText = Services.Localization.Localization.GetString("lbModule.Help", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbMultiModules.Text = Services.Localization.Localization.GetString("lbMultiModules.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbMultiModules.HelpText = Services.Localization.Localization.GetString("lbMultiModules.Help", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbPortal.Text = Services.Localization.Localization.GetString("lbPortal.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbPortal.HelpText = Services.Localization.Localization.GetString("lbPortal.Help", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lblAndCategory.Text = Services.Localization.Localization.GetString("lblAndCategory.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lblAndCategory.HelpText = Services.Localization.Localization.GetString("lblAndCategory.Help", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbExcludeCategory.Text = Services.Localization.Localization.GetString("lbExcludeCategory.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        Me.lbExcludeCategory.HelpText = Services.Localization.Localization.GetString("lbExcludeCategory.Help", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
    End Sub

#Region "My Properties"
    ''' <summary>
    ''' Kept in ViewState so the flag survives postbacks. When it has never been set it reads as
    ''' False. Setting it also shows or hides the exclude row at once, but GetData and the
    ''' MultiModules handler set that row's visibility again afterwards.
    ''' </summary>
    Public Property EnableExcludeCategory() As Boolean
        Get
            If Not (ViewState("EnableExcludeCategory") Is Nothing) Then
                Return CBool(ViewState("EnableExcludeCategory"))
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            Me.trExcludeCategory.Visible = Value
            ViewState("EnableExcludeCategory") = Value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The order matters because each list depends on the one before it. Modules are bound from the
    ''' portal selection, and that selection must be restored before BindCategory reads cboModule.
    ''' </summary>
    Public Sub GetData(ByVal Settings As Hashtable)

        Call BindPortals(Me.cboPortals)

        ' The current portal's ID is passed as the fallback selection.
        Call SetSelection(Settings, "SelectedPortal", Me.cboPortals, Me.PortalSettings.PortalId.ToString)


        'Get the current userInfo object
        Dim objUserInfo As Entities.Users.UserInfo
        objUserInfo = Entities.Users.UserController.GetCurrentUserInfo
        ' Only superusers may switch portals. Everyone else keeps whatever portal was restored
        ' above.
        If Not objUserInfo.IsSuperUser Then
            cboPortals.Enabled = False
        End If

        ' Integer.Parse throws if cboPortals has no selected value, for example when no portals
        ' were bound.
        BindModules(Integer.Parse(Me.cboPortals.SelectedValue))
        SetSelection(Settings, "SelectedModule", Me.cboModule)
        setCheckList(Settings, "SelectedModules", Me.chkModules)
        ' Called after the module selection is restored, so the categories match the saved module
        ' rather than the first entry.
        BindCategory()
        setCheckList(Settings, "SelectedCategory", Me.chkCategories)
        setCheckList(Settings, "AndCategory", Me.chkAndCategory)
        setCheckList(Settings, "ExcludeCategory", Me.chkExcludeCategory)
        SetCheckBox(Settings, "MultiModules", Me.chkMultiModules, False)

        ' This is the same visibility switch as chkMultiModules_CheckedChanged, and the two copies
        ' must be changed together.
        If chkMultiModules.Checked = True Then
            'MultiModules
            chkModules.Visible = True
            cboModule.Visible = False
            chkCategories.Visible = False
            trAndCategory.Visible = False
            trOrCategory.Visible = False
            trExcludeCategory.Visible = False
        Else
            'From Categories
            chkModules.Visible = False
            cboModule.Visible = True
            chkCategories.Visible = True
            trOrCategory.Visible = True
            trAndCategory.Visible = True
            trExcludeCategory.Visible = Me.EnableExcludeCategory
        End If
    End Sub

    ''' <summary>
    ''' Uses the selected module's ID, or -1 when cboModule has no selection. All three category
    ''' lists share one ArrayList, but DataBind copies the items at bind time. The "All" entry is
    ''' inserted only after the AND and exclude lists are bound, so it appears only in
    ''' chkCategories. For example, three categories give three rows in the AND and exclude lists
    ''' and four in chkCategories, with "All" first and valued -1.
    ''' </summary>
    Private Sub BindCategory()
        Dim objCtlItem As CategoryController
        Dim objInfo As CategoryInfo

        Dim intModuleID As Integer = -1
        If Not Me.cboModule.SelectedItem Is Nothing Then
            intModuleID = Integer.Parse(Me.cboModule.SelectedValue)
        End If

        objCtlItem = New CategoryController
        Dim arr As ArrayList = objCtlItem.GetByModules(intModuleID, False, True)

        Me.chkAndCategory.DataValueField = "ItemID"
        Me.chkAndCategory.DataTextField = "Title"
        Me.chkAndCategory.DataSource = arr
        Me.chkAndCategory.DataBind()

        Me.chkExcludeCategory.DataValueField = "ItemID"
        Me.chkExcludeCategory.DataTextField = "Title"
        Me.chkExcludeCategory.DataSource = arr
        Me.chkExcludeCategory.DataBind()

        ' An empty result gets no "All" entry, so chkCategories stays empty.
        If arr.Count > 0 Then
            objInfo = New CategoryInfo
            objInfo.Title = Services.Localization.Localization.GetString("All.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
            objInfo.ItemID = -1
            arr.Insert(0, objInfo)
        End If

        Me.chkCategories.DataValueField = "ItemID"
        Me.chkCategories.DataTextField = "Title"
        Me.chkCategories.DataSource = arr
        Me.chkCategories.DataBind()
    End Sub

    Private Function GetCategories() As String
        Return GetCheckListValue(Me.chkCategories)
    End Function

    Private Function GetAndCategories() As String
        Return GetCheckListValue(Me.chkAndCategory)
    End Function

    ''' <summary>
    ''' Clears cboModule first, and both module lists are rebound from scratch. A localized "all
    ''' modules" entry with ID Null.NullInteger goes at index 0 of both the drop-down and the
    ''' checklist. When GetModules returns Nothing, no entry is added and the lists bind with no
    ''' items.
    ''' </summary>
    Private Sub BindModules(ByVal pid As Integer)
        Me.cboModule.Items.Clear()
        Dim objModules As ModuleSelectorController
        Dim arrModules As ArrayList
        objModules = New ModuleSelectorController
        arrModules = objModules.GetModules(pid)
        Dim objInfo As Entities.Modules.ModuleInfo
        objInfo = New Entities.Modules.ModuleInfo
        objInfo.ModuleID = Null.NullInteger
        objInfo.ModuleTitle = Services.Localization.Localization.GetString("AllModule.Text", Services.Localization.Localization.GetResourceFile(Me, Myfilename))
        If Not arrModules Is Nothing Then
            arrModules.Insert(0, objInfo)
        End If

        Me.cboModule.DataValueField = "ModuleID"
        Me.cboModule.DataTextField = "ModuleTitle"
        Me.cboModule.DataSource = arrModules
        Me.cboModule.DataBind()

        Me.chkModules.DataValueField = "ModuleID"
        Me.chkModules.DataTextField = "ModuleTitle"
        Me.chkModules.DataSource = arrModules
        Me.chkModules.DataBind()
    End Sub

    ''' <summary>
    ''' Rebinding replaces the category items, so any checks made for the previous module are lost.
    ''' </summary>
    Protected Sub cboModule_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboModule.SelectedIndexChanged
        Call BindCategory()
    End Sub

    ''' <summary>
    ''' Modules are rebound before categories because BindCategory reads cboModule. After the
    ''' rebind, the drop-down falls back to its first item, the "all modules" entry, so categories
    ''' load for that entry.
    ''' </summary>
    Private Sub cboPortals_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPortals.SelectedIndexChanged

        Call BindModules(Integer.Parse(Me.cboPortals.SelectedValue))
        Call BindCategory()
    End Sub

    ''' <summary>
    ''' Handles a postback from the MultiModules box. The checked state shows the module checklist
    ''' and hides the single-module list and every category row. The unchecked state shows the
    ''' category rows again, with the exclude row depending on EnableExcludeCategory.
    ''' </summary>
    Private Sub chkMultiModules_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMultiModules.CheckedChanged
        If chkMultiModules.Checked = True Then
            'MultiModules
            chkModules.Visible = True
            cboModule.Visible = False
            chkCategories.Visible = False
            trAndCategory.Visible = False
            trOrCategory.Visible = False
            trExcludeCategory.Visible = False
        Else
            'From Categories
            chkModules.Visible = False
            cboModule.Visible = True
            chkCategories.Visible = True
            trAndCategory.Visible = True
            trOrCategory.Visible = True
            trExcludeCategory.Visible = Me.EnableExcludeCategory
        End If
    End Sub

#Region " Public Properties"
    ''' <summary>
    ''' Returns the raw drop-down value, or an empty string when nothing is selected. Callers parse
    ''' it themselves.
    ''' </summary>
    Public ReadOnly Property SelectedModule() As String
        Get
            Return Me.cboModule.SelectedValue
        End Get
    End Property

    ''' <summary>
    ''' The string format comes from GetCheckListValue, and the same helper shapes the other
    ''' checklist-based properties below.
    ''' </summary>
    Public ReadOnly Property SelectedModules() As String
        Get
            Return GetCheckListValue(Me.chkModules)
        End Get
    End Property

    Public ReadOnly Property SelectedCategories() As String
        Get
            Return GetCategories()
        End Get
    End Property

    ''' <summary>
    ''' Reads the AND list. Its categories come from the same module lookup as chkCategories but
    ''' without the "All" entry.
    ''' </summary>
    Public ReadOnly Property AndCategories() As String
        Get
            Return GetAndCategories()
        End Get
    End Property

    Public ReadOnly Property ExcludeCategories() As String
        Get
            Return GetCheckListValue(Me.chkExcludeCategory)
        End Get
    End Property

    ''' <summary>
    ''' Holds the portal chosen in the drop-down, which for non-superusers is fixed to the one
    ''' restored in GetData.
    ''' </summary>
    Public ReadOnly Property SelectedPortal() As String
        Get
            Return Me.cboPortals.SelectedValue
        End Get
    End Property

    ''' <summary>
    ''' Boolean.ToString gives "True" or "False".
    ''' </summary>
    Public ReadOnly Property MultiModules() As String
        Get
            Return Me.chkMultiModules.Checked.ToString
        End Get
    End Property
#End Region

#End Region

End Class
