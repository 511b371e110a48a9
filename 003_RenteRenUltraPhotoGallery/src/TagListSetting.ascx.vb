' Edits the tag list's settings: result limit, body template, sort field and which gallery module
' instance the list draws from. Page_Load fills the controls once and lists every gallery instance
' as a "TabID|ModuleID" pair, so one drop-down choice carries both ids. btnUpdate_Click stores the
' choices and splits that pair back into the TabId and ModuleId settings. Both buttons end by
' redirecting to the current tab.
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.UI.WebControls
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Security
Imports System.Web.UI.WebControls

Public MustInherit Class TagListSetting
    Inherits GlbControlBase

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then
                LocalizeDropDownList(cboMaxResults)
                MakeSelection(cboMaxResults, Me("MaxResults"))
                txtBodyTemplate.Text = Me("BodyTemplate")
                ' An empty stored template shows the same default markup the tag list uses.
                If txtBodyTemplate.Text = "" Then
                    txtBodyTemplate.Text = "<a href='[LINK]'><font class='[CLOUDCSSCLASS]'>[TAG]</font></a>"
                End If
                Dim strSorting As String = Me("SortingField")
                ' A missing sort setting counts as Articles, so exactly one radio button is always
                ' checked.
                If strSorting = "Articles" Or strSorting = "" Then
                    rdoArticles.Checked = True
                    rdoCreatedByDate.Checked = False
                Else
                    rdoArticles.Checked = False
                    rdoCreatedByDate.Checked = True
                End If
                Dim objArray As ArrayList = GetModuleInstances("RenteRen - UltraPhotoGallery")
                For i As Int32 = 0 To objArray.Count - 1
                    Dim objModuleInfo As ModuleInfo = CType(objArray(i), ModuleInfo)
                    cboModuleTabId.Items.Add(New ListItem(objModuleInfo.ModuleTitle, objModuleInfo.TabID.ToString + "|" + objModuleInfo.ModuleID.ToString))
                Next
                ' Rebuilds the pair format from the stored settings so the saved instance is
                ' selected again.
                MakeSelection(cboModuleTabId, Me("TabId") + "|" + Me("ModuleId"))
            End If
        Catch exc As Exception    'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    'Save
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' The selected value is stored as text; TagList replaces a negative parsed value with 50.
        Me("MaxResults") = cboMaxResults.SelectedValue
        Me("BodyTemplate") = txtBodyTemplate.Text
        If rdoArticles.Checked Then
            Me("SortingField") = "Articles"
        Else
            Me("SortingField") = "CreatedDate"
        End If
        Dim strModuleInstance As String = cboModuleTabId.SelectedValue
        ' Requiring the separator past position zero skips values with no pipe or an empty tab
        ' part, and in that case TabId and ModuleId keep their old values.
        If strModuleInstance.IndexOf("|") > 0 Then
            Dim strModuleArray As String()
            strModuleArray = strModuleInstance.Split("|"c)

            Dim intTabId As Int32 = Utility.SafeParse(strModuleArray(0))
            Dim intModuleId As Int32 = Utility.SafeParse(strModuleArray(1))
            ' The raw split strings are stored; TagList parses them later and treats a ModuleId of
            ' zero or less as not configured.
            Me("TabId") = strModuleArray(0)
            Me("ModuleId") = strModuleArray(1)
        End If
        ' we are done with the controls, return to the original site
        Response.Redirect(NavigateURL(Me.TabId))
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(NavigateURL(Me.TabId))
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
