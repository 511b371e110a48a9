' Lets an administrator pick a category and edit its role permissions in a permission grid,
' alongside a property editor for the portal's category settings. Init copies the CatId request
' parameter into the grid before Load runs, so the grid knows its category on postbacks too. On
' the first request only, Load fills the dropdown with categories from the category module named
' in the wrapper module settings, selects CatId if the list holds it, and hands the selection to
' the grid. Changing the dropdown reloads the control with the new CatId, and the update link
' saves the grid's permissions for the selected category.
Imports DotNetNuke.UI.WebControls
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Services.Exceptions
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals
Imports Pelviza.DNN.Services

#Region " Namespaces "


Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Collections
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security.Controls

#End Region
Namespace UI.Controls

Public Class EditCategoriesPermissions
    Inherits ContentModuleBase

#Region "Controles"

    Protected WithEvents lblSelectCategories As System.Web.UI.WebControls.Label
    Protected WithEvents ddlSelectCategories As System.Web.UI.WebControls.DropDownList
    Protected WithEvents dgCatPerm As CategoriesPermissionGrid
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkBack As System.Web.UI.WebControls.LinkButton
    Protected WithEvents peFiltering As PropertyEditorControl
    Protected WithEvents cmdSave As CommandButton
    Protected WithEvents cmdReset As CommandButton

#End Region

#Region "Événements"

    ''' <summary>
    ''' Runs before Load binds the dropdown; the dropdown selection for CatId is applied in Load
    ''' once the list is bound.
    ''' </summary>
    Private Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

        'Set the CatPerm tab grid
        If Not Request.Params("CatId") Is Nothing Then
            ' This is the only place the grid gets its category on postbacks, because Load assigns
            ' CatID only on the first request.
            dgCatPerm.CatID = Request.Params("CatId")
        End If

    End Sub


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            If Not Page.IsPostBack Then
                ' The module-scoped wrapper settings supply CategoriesModuleId, which decides
                ' whose categories fill the dropdown.
                Dim objWrapperModSettings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, ModuleId)

                Dim rc As New RoleController
                Dim arrRoles As New ArrayList

                'Get All Categories Modules took linked with Posts
                Dim alCategoriesModules As New List(Of CategoryInfo)(Business.CategoryController.GetAvailableCategoriesFromCategoryModuleId(objWrapperModSettings.CategoriesModuleId).Values)


                'Set the Categories (from Post Module)
                If Not alCategoriesModules Is Nothing Then

                    ddlSelectCategories.DataSource = alCategoriesModules
                    ddlSelectCategories.DataTextField = "Name"
                    ddlSelectCategories.DataValueField = "CategoryID"
                    ddlSelectCategories.DataBind()

                    ' The FindByValue check keeps a CatId that is not in the bound list from being
                    ' assigned, since setting SelectedValue to a value missing from Items throws;
                    ' in that case the first item stays selected.
                    If Not Request.Params("CatId") Is Nothing AndAlso Not ddlSelectCategories.Items.FindByValue(Request.Params("CatId")) Is Nothing Then
                        ddlSelectCategories.SelectedValue = Request.Params("CatId")
                    End If

                    'Load the CatPerm tab grid
                    dgCatPerm.CatID = ddlSelectCategories.SelectedValue

                End If


            End If

            ' Bound on every request, postbacks included, from the ViewState-cached settings, so
            ' no settings lookup is repeated after the first load.
            peFiltering.DataSource = CategoriesSettings
            peFiltering.DataBind()

        Catch exc As Exception    'Modules failed to load
            ' Load errors are passed to the DotNetNuke module exception handler instead of failing
            ' the whole page.
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click

        ''Construction of the Permissions Object
        Dim objPermissions As CategoriesPermissionsController = New CategoriesPermissionsController
        ' The category id comes from the dropdown, whose items and selection survive the postback
        ' through ViewState, not from the CatId parameter.
        objPermissions.UpdateCategoriesPermissions(dgCatPerm.Permissions, CType(ddlSelectCategories.SelectedValue, Integer))

    End Sub


    Private Sub ddlSelectCategories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlSelectCategories.SelectedIndexChanged
        ' A redirect rather than a rebind, so the page reloads under the "CatPerm" control key
        ' with the new CatId and Init and Load set up the grid from scratch.
        Response.Redirect(EditUrl("CatId", ddlSelectCategories.SelectedValue, "CatPerm"))
    End Sub


    Public ReadOnly Property CategoriesSettings() As CategoriesSettings
        Get
            ' The settings are read once and then cached in ViewState, so later postbacks reuse
            ' the stored object.
            If Me.ViewState("CategoriesSettings") Is Nothing Then
                Dim objMc As New ModuleController
                Dim objMod As ModuleInfo = objMc.GetModuleByDefinition(PortalController.GetCurrentPortalSettings.PortalId, Constants.Business.ModuleWorkflowName)

                ' Read from portal scope, so every module on the portal shares these category
                ' settings.
                Dim objWorkflowSettings As WorkflowSettings = SettingsController.GetModuleSettings(Of WorkflowSettings)(SettingsScope.PortalSettings, NukeHelper.PortalId)
                Me.ViewState("CategoriesSettings") = objWorkflowSettings.CategoriesSettings
            End If
            Return CType(Me.ViewState("CategoriesSettings"), CategoriesSettings)
        End Get
    End Property


#End Region

End Class

End Namespace
