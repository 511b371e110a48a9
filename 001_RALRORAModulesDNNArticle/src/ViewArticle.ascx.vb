' Settings editor for the article-view module: on first load it fills each control from the
' module's Settings and on save writes every control back through
' ModuleController.UpdateModuleSetting under the matching key. The module drop-down drives which
' articles the article list offers, both at load and when the module selection changes.
' SetControls shows or hides the source picker, the keep-pass-in-ID checkbox and the article row
' according to the selected view type, and runs at load and on every type change. The template
' selector control is handed its setting keys before it loads, and saves itself during
' UpdateSettings.
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Exceptions.Exceptions
Imports DotNetNuke.Entities.Modules

''' <summary>
''' Summary description for Settings.
''' </summary>
Partial Public Class ViewArticleSettings
    Inherits ModuleSettingsBase

#Region "Event Handlers"

    Public Overrides Sub LoadSettings()

        Try
            ' Loading runs only on the first request so that a postback, such as changing the type
            ' or module, keeps the user's unsaved edits instead of resetting them from stored
            ' settings.
            If Not Page.IsPostBack Then
                'Module
                pubModule.SetSelection(Settings, "ViewArticleType", cboType)
                ctlSource.GetData(Settings)
                pubModule.SetCheckBox(Settings, "SavePassinid", chkKeepPassInID, True)

                pubModule.BindModules(PortalId, cboModule, "DesktopModules/DNNArticle/DNNArticle.ascx")

                Dim objArticleController As New DNNArticleController
                Dim edit As String = CStr(Settings("ExistingArticleID"))
                ' An empty setting skips the lookup; a saved value of Null.NullInteger.ToString,
                ' written by UpdateSettings when no article was chosen, parses but fails
                ' Null.IsNull, so no module is preselected.
                If edit <> "" Then
                    If Not Null.IsNull(Integer.Parse(edit)) Then
                        Dim moduleid As Integer = objArticleController.GetDNNArticleModuleIDByItemID(Integer.Parse(edit))
                        ' The module is selected only if it is among the bound modules, and this
                        ' must happen before the article query below, which reads
                        ' cboModule.SelectedValue.
                        If Not cboModule.Items.FindByValue(moduleid.ToString) Is Nothing Then
                            cboModule.Items.FindByValue(moduleid.ToString).Selected = True
                        End If
                    End If
                End If

                ' Fetches articles of the selected module with the active-only and approved-only
                ' filters and a count argument of 500.
                Dim objArticles As List(Of DNNArticleInfo) = objArticleController.GetTopArticlesBySQL(-1, cboModule.SelectedValue, "", "", 500, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)

                lstArticles.DataTextField = "Title"
                lstArticles.DataValueField = "ItemID"
                lstArticles.DataSource = objArticles
                lstArticles.DataBind()

                ' If the saved article is not in this list, for example because it is inactive or
                ' unapproved, nothing is selected, and saving then stores Null.NullInteger.
                If Not lstArticles.Items.FindByValue(edit) Is Nothing Then
                    lstArticles.Items.FindByValue(edit).Selected = True
                End If

                'SEO
                pubModule.SetCheckBox(Settings, "DisableSEO", chkDisableSEO, False)
                'Rating
                pubModule.SetCheckBox(Settings, "DisableRating", chkDisableRating, False)
                'Comments
                pubModule.SetCheckBox(Settings, "DisableComment", chkDisableComment, False)

                ' Runs after cboType has been set from Settings so visibility matches the saved
                ' view type.
                SetControls()


                'Reset Template
                ctlViewTemplateSelector.ModuleID = ModuleId
                ' The selector must receive its module, settings and the three setting keys before
                ' LoadSettings, because those keys name where it reads and, on save, writes the
                ' template.
                ctlViewTemplateSelector.Settings = Settings
                ctlViewTemplateSelector.DefaultTemplate = Localization.GetString("DefaultViewDisplayTemplate.Text", pubModule.GetSharedResourceFile)
                ctlViewTemplateSelector.TemplateTextSetting = "ViewTemplate"
                ctlViewTemplateSelector.TemplateTypeSetting = "ViewTemplateTypeSetting"
                ctlViewTemplateSelector.TemplateFileSetting = "ViewTemplateFileSetting"

                ctlViewTemplateSelector.LoadSettings()
                pubModule.SetCheckBox(Settings, "UseMainModuleTemplate", chkUseMainModuleTemplate, True)
                ' The template row is hidden whenever the main module's template is used; the
                ' CheckedChanged handler below keeps this in step.
                trViewTemplate.Visible = Not chkUseMainModuleTemplate.Checked

                Dim objPortalTabs As ArrayList = GetPortalTabs(PortalId, True, True, False, False, True)

                cboRedirectPage.DataSource = objPortalTabs
                cboRedirectPage.DataTextField = "TabName"
                cboRedirectPage.DataValueField = "TabID"
                cboRedirectPage.DataBind()
                ' The drop-down is bound before SetSelection so the saved tab ID can be matched
                ' against its items.
                pubModule.SetSelection(Settings, "RedirectPage", cboRedirectPage)

                pubModule.SetCheckBox(Settings, "ShowArticleTitle", chkShowArticleTitle, False)
                pubModule.SetCheckBox(Settings, "AllowShowExpiredArticle", chkShowExpiredArticle, True)
                pubModule.SetCheckBox(Settings, "CheckPermission", chkCheckPermission, True)

                pubModule.BindCSSFile(ddlCSS)
                ' Same ordering as the redirect page: the CSS file list is bound first, then the
                ' saved file is selected.
                pubModule.SetSelection(Settings, "ArticleListCSSFile", ddlCSS)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Public Overrides Sub UpdateSettings()
        Try
            Dim objModules As New ModuleController

            ' The source control's five values are stored separately; the categories go under the
            ' key "SelectedCategory".
            objModules.UpdateModuleSetting(ModuleId, "SelectedPortal", ctlSource.SelectedPortal)
            objModules.UpdateModuleSetting(ModuleId, "SelectedModules", ctlSource.SelectedModules)
            objModules.UpdateModuleSetting(ModuleId, "MultiModules", ctlSource.MultiModules)
            objModules.UpdateModuleSetting(ModuleId, "SelectedModule", ctlSource.SelectedModule)
            objModules.UpdateModuleSetting(ModuleId, "SelectedCategory", ctlSource.SelectedCategories)

            If Not lstArticles.SelectedItem Is Nothing Then
                ' With no article chosen, Null.NullInteger.ToString is stored, which LoadSettings
                ' recognises and skips.
                objModules.UpdateModuleSetting(ModuleId, "ExistingArticleID", lstArticles.SelectedValue)
            Else
                objModules.UpdateModuleSetting(ModuleId, "ExistingArticleID", Null.NullInteger.ToString)
            End If
            ' Checkbox settings are stored as Boolean.ToString text, "True" or "False".
            objModules.UpdateModuleSetting(ModuleId, "SavePassinid", chkKeepPassInID.Checked.ToString)

            objModules.UpdateModuleSetting(ModuleId, "ViewArticleType", cboType.SelectedValue)

            'SEO
            objModules.UpdateModuleSetting(ModuleId, "DisableSEO", chkDisableSEO.Checked.ToString)
            objModules.UpdateModuleSetting(ModuleId, "DisableComment", chkDisableComment.Checked.ToString)
            objModules.UpdateModuleSetting(ModuleId, "DisableRating", chkDisableRating.Checked.ToString)

            'Reset Template
            ctlViewTemplateSelector.SaveSettings()

            objModules.UpdateModuleSetting(ModuleId, "UseMainModuleTemplate", chkUseMainModuleTemplate.Checked.ToString)
            objModules.UpdateModuleSetting(ModuleId, "RedirectPage", cboRedirectPage.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "ShowArticleTitle", chkShowArticleTitle.Checked.ToString)
            objModules.UpdateModuleSetting(ModuleId, "AllowShowExpiredArticle", chkShowExpiredArticle.Checked.ToString)
            objModules.UpdateModuleSetting(ModuleId, "CheckPermission", chkCheckPermission.Checked.ToString)
            objModules.UpdateModuleSetting(ModuleId, "ArticleListCSSFile", ddlCSS.SelectedValue)
        Catch exc As Exception
            ' Each setting is written as its own call, so an exception partway leaves the settings
            ' written before it already saved.
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

    Private Sub SetControls()

        ' Visibility per type: 0 shows only the keep-pass-in-ID checkbox; 1 only the article row;
        ' 2 only the source picker; 3 the checkbox and article row; 4 the source picker and
        ' checkbox. Any other value leaves visibility as it was.
        Select Case CInt(cboType.SelectedValue)
            Case 0
                ctlSource.Visible = False
                chkKeepPassInID.Visible = True
                trArticle.Visible = False
            Case 1
                ctlSource.Visible = False
                chkKeepPassInID.Visible = False
                trArticle.Visible = True
            Case 2
                ctlSource.Visible = True
                chkKeepPassInID.Visible = False
                trArticle.Visible = False
            Case 3
                ctlSource.Visible = False
                chkKeepPassInID.Visible = True
                trArticle.Visible = True
            Case 4
                ctlSource.Visible = True
                chkKeepPassInID.Visible = True
                trArticle.Visible = False
        End Select
    End Sub

    Private Sub cboType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboType.SelectedIndexChanged
        ' Reapplies the visibility rules when the type changes, without touching any stored
        ' setting.
        SetControls()
    End Sub

    Private Sub cboModule_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboModule.SelectedIndexChanged
        Dim objArticleController As New DNNArticleController
        ' Rebinding replaces all items, so any earlier article selection is lost and the list
        ' shows the new module's articles.
        Dim objArticles As List(Of DNNArticleInfo) = objArticleController.GetTopArticlesBySQL(-1, cboModule.SelectedValue, "", "", 500, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)

        lstArticles.DataTextField = "Title"
        lstArticles.DataValueField = "ItemID"
        lstArticles.DataSource = objArticles
        lstArticles.DataBind()
    End Sub

    Protected Sub chkUseMainModuleTemplate_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseMainModuleTemplate.CheckedChanged
        trViewTemplate.Visible = Not chkUseMainModuleTemplate.Checked
    End Sub

End Class
