' Fills the category selector with the categories offered by the category module set in the
' hosting module's settings. It finds the parent module, reads its WrapperSettings, and lists the
' values of the returned dictionary.
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports DotNetNuke.Entities.Modules
Imports Pelviza.Web.UI.WebControls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.UI

Namespace UI.Controls


    ''' <summary>
    ''' Category selector on this module
    ''' </summary>
    Public Class CategorySelector
        Inherits SelectorControl(Of CategoryInfo)

        Public Overrides Function GetEntities() As IList(Of CategoryInfo)

            Dim objMod As PortalModuleBase = FormHelper.GetParentModuleBase(Me)
            Dim objModuleSettings As WrapperSettings = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of WrapperSettings)(Pelviza.DNN.Settings.SettingsScope.ModuleSettings, objMod.ModuleId)
            Dim l_ctrCategories As Dictionary(Of Integer, CategoryInfo) = CategoryController.GetAvailableCategoriesFromCategoryModuleId(objModuleSettings.CategoriesModuleId)

            ' A new list is returned, so adding to or removing from it leaves the controller's
            ' dictionary unchanged; order follows the dictionary's enumeration.
            Return New List(Of CategoryInfo)(l_ctrCategories.Values)
        End Function
    End Class
End Namespace
