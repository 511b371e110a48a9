' Edits the stored settings of a category tree module by filling form controls from the module's
' settings on the first request and writing every control back as a string setting on update.
' Three lists cascade: the chosen portal decides which article modules are listed, and the chosen
' module decides which categories are listed. A change to either list rebinds everything below it,
' so the category list always belongs to the selected module. Other controls map one to one onto
' named setting keys, and load and update use the same key names.
Imports DotNetNuke.Entities.Modules

''' <summary>
''' Settings control for the module. Its controls are declared in the markup, and its helper calls
''' go through pubModule.
''' </summary>
Public MustInherit Class CategorySettings
    Inherits DotNetNuke.Entities.Modules.ModuleSettingsBase

    Public Overrides Sub LoadSettings()
        Try
            ' Binds and selects only on the first request, so that on a postback the choices the
            ' user has just made are not overwritten by the stored values.
            If Not Page.IsPostBack Then
                pubModule.BindPortals(cboPortals)
                ' The current portal's id is passed as the fourth argument, next to the stored
                ' "SelectedPortal" key.
                pubModule.SetSelection(Settings, "SelectedPortal", cboPortals, PortalSettings.PortalId.ToString)
                ' Integer.Parse of the selected portal value throws if the portal list has no
                ' selection. The Catch block below handles that.
                pubModule.BindModules(Integer.Parse(cboPortals.SelectedValue), cboModules, "DesktopModules/DNNArticle/DNNArticle.ascx")

                ' The modules must be bound before this selection runs, and BindCategory must run
                ' after it, so that the categories come from the stored module rather than the
                ' first one in the list.
                pubModule.SetSelection(Settings, "SelectedModule", cboModules)
                BindCategory()

                pubModule.SetSelection(Settings, "SelectedCategory", cboCategory)
                ' The article list modules come from the current PortalId, not from the portal
                ' chosen in cboPortals.
                pubModule.BindModules(PortalId, cboArticleList, "DesktopModules/DNNArticleList/DNNArticle_List.ascx", True)
                pubModule.SetSelection(Settings, "SelectedArticleList", cboArticleList)

                ctlTreeNodeImage.FileFilter = "jpg,jpeg,jpe,gif,bmp,png,swf"
                ' The stored URLs are read back as-is. On save they pass through pubModule.GetURL.
                ctlTreeNodeImage.Url = CType(Settings("TreeNodeImage"), String)
                ctlCollapseImageURL.Url = CType(Settings("CollapseImageUrl"), String)
                ctlExpandImageURL.Url = CType(Settings("ExpandImageUrl"), String)
                ctlArticleImageURL.Url = CType(Settings("ArticleIcon"), String)

                ctlTreeNodeImage.FileFilter = "jpg,jpeg,jpe,gif,bmp,png,swf"
                ctlCollapseImageURL.FileFilter = "jpg,jpeg,jpe,gif,bmp,png,swf"
                ctlExpandImageURL.FileFilter = "jpg,jpeg,jpe,gif,bmp,png,swf"
                ctlArticleImageURL.FileFilter = "jpg,jpeg,jpe,gif,bmp,png,swf"

                pubModule.SetCheckBox(Settings, "DisplayCategoriesLines", chkShowLines, True)
                pubModule.SetCheckBox(Settings, "CategoriesExpanded", chkExpandNode, True)
                pubModule.SetCheckBox(Settings, "EnableIMC", chkEnableIMC, False)
                pubModule.SetCheckBox(Settings, "DisplayArticleinCategoryTree", chkDisplayArticle, False)

                txtIndent.Text = CType(Settings("NodeIndent"), String)
                txtNodeStyle.Text = CType(Settings("NodeStyle"), String)
                txtSelectedNodeStyle.Text = CType(Settings("SelectedNodeStyle"), String)
                txtArtitleTitleLength.Text = CType(Settings("ArticleTitleLength"), String)
                pubModule.SetCheckBox(Settings, "ShowOnlyToAdmin", chkShowMeToAdminOnly, False)
                txtCategoryNodeTemplate.Text = CType(Settings("CategoryNodeTemplate"), String)
                ' An empty or missing template falls back to "[TITLE]", so the tree nodes always
                ' have a template to show.
                If txtCategoryNodeTemplate.Text = "" Then txtCategoryNodeTemplate.Text = "[TITLE]"
                pubModule.SetCheckBox(Settings, "EnableCategoryLink", chkEnableCategoryLink, True)
                'following are new since 5.81
                pubModule.BindTabs(PortalId, cboTabs, "DesktopModules/DNNArticle/ViewDNNArticle.ascx")
                ' The page list is filtered to pages holding the article view control.
                pubModule.SetSelection(Settings, "ViewTab", cboTabs)
                pubModule.SetCheckBox(Settings, "ShowAllCategories", chkShowAllCategory, False)
                pubModule.SetCheckBox(Settings, "PopulateOnDemand", chkPopularonDemand, False)
                pubModule.SetSelection(Settings, "OrderField", cboOrderField)
                pubModule.SetSelection(Settings, "Order", cboOrder)
                pubModule.SetSelection(Settings, "CategoryOrderField", cboCategoryViewField)
                pubModule.SetSelection(Settings, "CategoryOrder", cboCategoryOrder)
                pubModule.SetCheckBox(Settings, "ShowCategoryImage", chkShowCategoryImage, True)
            End If
        Catch ex As Exception
            ' Any failure while loading goes to the framework's module load handler instead of
            ' breaking the page.
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves every control's current state under the same keys LoadSettings reads, one
    ''' UpdateModuleSetting call per key.
    ''' </summary>
    Public Overrides Sub UpdateSettings()
        Try
            Dim controller As New DotNetNuke.Entities.Modules.ModuleController
            controller.UpdateModuleSetting(ModuleId, "SelectedPortal", cboPortals.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "SelectedCategory", cboCategory.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "SelectedModule", cboModules.SelectedValue)
            ' Each image URL is normalised with the portal id before it is stored.
            controller.UpdateModuleSetting(ModuleId, "CollapseImageUrl", pubModule.GetURL(ctlCollapseImageURL.Url, Me.PortalId))
            controller.UpdateModuleSetting(ModuleId, "ExpandImageUrl", pubModule.GetURL(ctlExpandImageURL.Url, Me.PortalId))
            controller.UpdateModuleSetting(ModuleId, "ArticleIcon", pubModule.GetURL(ctlArticleImageURL.Url, Me.PortalId))
            controller.UpdateModuleSetting(ModuleId, "TreeNodeImage", pubModule.GetURL(ctlTreeNodeImage.Url, Me.PortalId))

            ' Checkbox states are stored as Boolean.ToString text, "True" or "False".
            controller.UpdateModuleSetting(ModuleId, "DisplayArticleinCategoryTree", chkDisplayArticle.Checked.ToString)
            controller.UpdateModuleSetting(ModuleId, "EnableIMC", chkEnableIMC.Checked.ToString)
            controller.UpdateModuleSetting(ModuleId, "DisplayCategoriesLines", chkShowLines.Checked.ToString)
            controller.UpdateModuleSetting(ModuleId, "CategoriesExpanded", chkExpandNode.Checked.ToString)

            controller.UpdateModuleSetting(ModuleId, "NodeIndent", txtIndent.Text)
            controller.UpdateModuleSetting(ModuleId, "NodeStyle", txtNodeStyle.Text)
            controller.UpdateModuleSetting(ModuleId, "SelectedNodeStyle", txtSelectedNodeStyle.Text)
            ' The title length is saved as typed, with no numeric check here.
            controller.UpdateModuleSetting(ModuleId, "ArticleTitleLength", txtArtitleTitleLength.Text)
            controller.UpdateModuleSetting(ModuleId, "ShowOnlyToAdmin", chkShowMeToAdminOnly.Checked.ToString)
            controller.UpdateModuleSetting(ModuleId, "CategoryNodeTemplate", txtCategoryNodeTemplate.Text)
            controller.UpdateModuleSetting(ModuleId, "EnableCategoryLink", chkEnableCategoryLink.Checked.ToString)
            'following are new since 5.81
            controller.UpdateModuleSetting(ModuleId, "ViewTab", cboTabs.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "ShowAllCategories", chkShowAllCategory.Checked.ToString)
            controller.UpdateModuleSetting(ModuleId, "PopulateOnDemand", chkPopularonDemand.Checked.ToString)
            controller.UpdateModuleSetting(ModuleId, "OrderField", cboOrderField.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "Order", cboOrder.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "SelectedArticleList", cboArticleList.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "CategoryOrderField", cboCategoryViewField.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "CategoryOrder", cboCategoryOrder.SelectedValue)
            controller.UpdateModuleSetting(ModuleId, "ShowCategoryImage", chkShowCategoryImage.Checked.ToString)

        Catch ex As Exception
            ' Save errors are routed to the same module load handler that LoadSettings uses.
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' A portal change rebinds the module list for that portal and then the categories for
    ''' whichever module is now selected. The stored selections are not applied again.
    ''' </summary>
    Private Sub cboPortals_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPortals.SelectedIndexChanged
        pubModule.BindModules(Integer.Parse(cboPortals.SelectedValue), cboModules, "DesktopModules/DNNArticle/DNNArticle.ascx")
        BindCategory()
    End Sub

    ''' <summary>
    ''' Fills cboCategory from the categories of the selected module. The item's ItemID becomes the
    ''' value and its Title becomes the text, so "SelectedCategory" stores an ItemID.
    ''' </summary>
    Private Sub BindCategory()
        Dim iModuleID As Integer = -1
        ' When the module list is empty, -1 is passed. For example, a portal with no article
        ' module gives GetByModules(-1, True, True).
        If Not cboModules.SelectedItem Is Nothing Then iModuleID = Integer.Parse(cboModules.SelectedValue)
        Dim objArticle As New CategoryController
        Dim arr As ArrayList = objArticle.GetByModules(iModuleID, True, True)
        cboCategory.DataValueField = "ItemID"
        cboCategory.DataTextField = "Title"
        cboCategory.DataSource = arr
        cboCategory.DataBind()
    End Sub
  
    ''' <summary>
    ''' A module change refreshes only the category list, because the portal stays the same.
    ''' </summary>
    Private Sub cboModules_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboModules.SelectedIndexChanged
        BindCategory()
    End Sub

End Class
