Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Collections

MustInherit Partial Class SearchSettings
	Inherits GlbControlBase

	''' <summary>
	''' Work is done only on the first request, so on postback the radio buttons and module choice
	''' keep what the user picked.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			If Page.IsPostBack = False Then
				' bind the list of UPG instances available to link
				BindModules()

				Dim strSearchMode As String = Setting("SearchMode")
				' Only the exact value "Word" selects word mode; an empty, missing or other value
				' falls back to string mode.
				If strSearchMode = "Word" Then
					rdoWord.Checked = True
					rdoString.Checked = False
				Else
					rdoString.Checked = True
					rdoWord.Checked = False
				End If

				' Results mode is kept per portal through HostSettingsController, not in the
				' module's own Setting, so it affects every gallery search in the portal.
				Dim strResultsMode As String = HostSettingsController.GetHostSettings(PortalId, "ResultsMode")
				If strResultsMode = "Lightbox" Then
					rdoLightbox.Checked = True
					rdoChosenPresentation.Checked = False
				Else
					rdoChosenPresentation.Checked = True
					rdoLightbox.Checked = False
				End If
				' Hiding the row for anyone who is neither a super user nor a portal administrator
				' also stops btnUpdate_Click from writing the portal-wide results mode.
				If UserInfo.IsSuperUser Or Utility.IsInRole(UserInfo.UserID, PortalSettings.AdministratorRoleName, PortalId) Then
					'NOP
				Else
					trResultsMode.Visible = False
				End If

				' Builds the same "ModuleID|TabID" form that BindModules uses as item values; for
				' example, module 12 on tab 5 gives "12|5".
				Dim strSelect As String = Setting("LinkedModule") & "|" & Setting("LinkedTab")
				MakeSelection(cboModules, strSelect)
			End If
		Catch exc As Exception 'Module failed to load
			Exceptions.ProcessModuleLoadException(Me, exc)
		End Try
	End Sub

	Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
		Dim objModules As New Entities.Modules.ModuleController

		If rdoWord.Checked Then
			Setting("SearchMode") = "Word"
		Else
			Setting("SearchMode") = "String"
		End If
		' Writes the portal-wide results mode only when the row is visible, which Page_Load allows
		' only for super users and administrators.
		If trResultsMode.Visible Then
			If rdoLightbox.Checked Then
				HostSettingsController.SetHostSettings(PortalId, "ResultsMode", "Lightbox")
			Else
				HostSettingsController.SetHostSettings(PortalId, "ResultsMode", "ChosenPresentation")
			End If
		End If
		Dim strModule As String = cboModules.SelectedValue
		' The pipe must come after position 0. The "all modules" item "0|0" passes and stores 0
		' and 0. An empty selection gives -1 and leaves the stored link unchanged.
		If strModule.IndexOf("|") > 0 Then
			Dim arrModule() As String = strModule.Split("|".ToCharArray())
			Setting("LinkedModule") = arrModule(0)
			Setting("LinkedTab") = arrModule(1)
		End If
		Response.Redirect(DotNetNuke.Common.Globals.NavigateURL, True)
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Response.Redirect(DotNetNuke.Common.Globals.NavigateURL, True)
	End Sub

	Private Sub BindModules()
		' Each gallery module instance becomes one item whose value packs its module and tab ids
		' as "ModuleID|TabID".
		Dim arrModules As ArrayList = GetModuleInstances("RenteRen - UltraPhotoGallery")
		Dim intCounter As Integer
		For intCounter = 0 To arrModules.Count - 1
			Dim objModule As Entities.Modules.ModuleInfo = CType(arrModules.Item(intCounter), Entities.Modules.ModuleInfo)
			cboModules.Items.Add(New System.Web.UI.WebControls.ListItem(objModule.ModuleTitle, objModule.ModuleID.ToString & "|" & objModule.TabID.ToString))
		Next intCounter
		' Inserted after the loop at index 0, so the "all modules" entry with value "0|0" sits at
		' the top of the list.
		cboModules.Items.Insert(0, New System.Web.UI.WebControls.ListItem("<" & Localization.GetString("AllModules", LocalResourceFile) & ">", "0|0"))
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
