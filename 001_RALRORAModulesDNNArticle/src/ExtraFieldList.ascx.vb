' Lists the extra fields defined for the current module instance and offers links to add a new
' field or go back to the page. Access is checked on each load before the list is bound. A user
' without edit rights who is also outside the configured content-management roles is redirected
' away before any data is read.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Public Class ExtraFieldList
    Inherits Entities.Modules.PortalModuleBase

#Region " Private Members "

#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Both conditions must fail for the redirect to happen. Either edit permission on the
            ' module or membership in the roles from the module settings is enough to stay.
            If ((Not IsEditable) And (Not PortalSecurity.IsInRoles(ContentManagementRoles))) Then
                Response.Redirect(NavigateURL(), True)
            End If

            Dim allfields As List(Of ExtraFieldInfo)
            Dim objExtraFieldController As New ExtraFieldController
            ' Binding runs on every request, postbacks included, so the list always shows the
            ' stored fields for this ModuleId.
            allfields = objExtraFieldController.GetByModules(ModuleId)

            lst.DataSource = allfields
            lst.DataBind()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            ' Opens the ExtraFieldEdit control on the same tab and passes mid, so the editor knows
            ' which module the new field belongs to.
            Response.Redirect(NavigateURL(TabId, "ExtraFieldEdit", "mid=" & ModuleId.ToString), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReturn.Click
        Try
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

#Region " Private Members "
    Private ReadOnly Property ContentManagementRoles() As String
        Get
            ' Returns an empty string when the setting is absent or empty, so callers never
            ' receive Nothing.
            If Not Settings("ContentManagementRoles") Is Nothing AndAlso CType(Settings("ContentManagementRoles"), String) <> "" Then
                Return CType(Settings("ContentManagementRoles"), String)
            Else
                Return ""
            End If
        End Get
    End Property
#End Region


End Class
