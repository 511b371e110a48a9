' Fills the article module's settings page from the module's stored Settings collection on the
' first request only. LoadSettings overrides the DotNetNuke ModuleSettingsBase hook. It configures
' a series of template selector controls, binds lists of pages, modules, directories, languages
' and CSS files, then copies each stored value into a check box, text box, drop-down or role list.
' Where the stored value is empty, it falls back to a localized or literal default. Everything is
' read from the inherited Settings collection and nothing is written back here; any exception
' raised while filling the form goes to DotNetNuke's module load exception handling instead of
' propagating.
Imports DotNetNuke.Services.Exceptions
Imports System.Data.SqlClient
Imports System.Web.UI

Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Security.Permissions


Imports Telerik.Web.UI
Imports System.Web.UI.WebControls

Imports RALRORA.Modules.Common
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Instrumentation
Imports System.Xml.Serialization
Imports RALRORA.Modules.DNNArticle.ZLControls

Partial Public Class Settings
    Inherits ModuleSettingsBase

#Region " Base Method Implementations "

    ''' <summary>
    ''' Every read below goes through the Settings hashtable keyed by setting name, so a key that
    ''' was never saved comes back as Nothing. CType(Nothing, String) then yields Nothing, which the
    ''' empty-string checks treat as "" because VB string equality treats Nothing and "" alike.
    ''' </summary>
    Public Overrides Sub LoadSettings()


        Try
            ' Runs only on the first request, because on a postback the controls carry what the
            ' user just typed; reloading stored values then would overwrite those edits before
            ' they could be saved.
            If Page.IsPostBack = False Then
                ' Holds the role list for the "show me to roles" selector, worked out near the end
                ' of the block.
                Dim str As String
                ' Each template selector is given the module, the settings collection, a fallback
                ' template and three key names saying where its template text, template type and
                ' template file are stored. LoadSettings is called last so that it runs with all
                ' of these already assigned.
                ctlTemplateSelector.ModuleID = ModuleId
                ctlTemplateSelector.Settings = Settings
                ' The list and view defaults come from the shared resource file, while the email,
                ' comment and attachment defaults below use this control's LocalResourceFile.
                ctlTemplateSelector.DefaultTemplate = Localization.GetString("DefaultDisplayTemplate.Text", pubModule.GetSharedResourceFile)
                ctlTemplateSelector.TemplateTextSetting = "template"
                ctlTemplateSelector.TemplateTypeSetting = "TemplateTypeSetting"
                ctlTemplateSelector.TemplateFileSetting = "TemplateFileSetting"
                ctlTemplateSelector.LoadSettings()


                ctlViewTemplateSelector.ModuleID = ModuleId
                ctlViewTemplateSelector.Settings = Settings
                ctlViewTemplateSelector.DefaultTemplate = Localization.GetString("DefaultViewDisplayTemplate.Text", pubModule.GetSharedResourceFile)
                ctlViewTemplateSelector.TemplateTextSetting = "ViewTemplate"
                ctlViewTemplateSelector.TemplateTypeSetting = "ViewTemplateTypeSetting"
                ctlViewTemplateSelector.TemplateFileSetting = "ViewTemplateFileSetting"
                ctlViewTemplateSelector.LoadSettings()

                ctlRelatedArticlesTemplate.ModuleID = ModuleId
                ctlRelatedArticlesTemplate.Settings = Settings
                ctlRelatedArticlesTemplate.DefaultTemplate = Localization.GetString("RelatedArticlesDisplayTemplate.Text", pubModule.GetSharedResourceFile)
                ctlRelatedArticlesTemplate.TemplateTextSetting = "RelatedArticleTemplate"
                ctlRelatedArticlesTemplate.TemplateTypeSetting = "RelatedArticleTemplateTypeSetting"
                ctlRelatedArticlesTemplate.TemplateFileSetting = "RelatedArticleTemplateFileSetting"
                ctlRelatedArticlesTemplate.LoadSettings()


                ctlEmailTemplateSelector.ModuleID = ModuleId
                ctlEmailTemplateSelector.Settings = Settings
                ctlEmailTemplateSelector.DefaultTemplate = Localization.GetString("DefaultEmailTemplate.Text", LocalResourceFile)
                ctlEmailTemplateSelector.TemplateTextSetting = "EmailTemplate"
                ctlEmailTemplateSelector.TemplateTypeSetting = "EmailTemplateTypeSetting"
                ctlEmailTemplateSelector.TemplateFileSetting = "EmailTemplateFileSetting"
                ctlEmailTemplateSelector.LoadSettings()

                ' The header and footer selectors also get a SubPath and an empty default, so with
                ' nothing saved they start blank rather than with localized text. Their key names
                ' are matched exactly, including the plural "HeaderTemplateFileSettings", so
                ' whatever saves them must use the same spelling.
                With ctlHeaderTemplateSelector
                    .ModuleID = ModuleId
                    .SubPath = "ArticleListHeaderTemplate"
                    .Settings = Settings
                    .DefaultTemplate = String.Empty
                    .TemplateTextSetting = "HeaderTemplate"
                    .TemplateTypeSetting = "HeaderTemplateTypeSetting"
                    .TemplateFileSetting = "HeaderTemplateFileSettings"
                    .LoadSettings()
                End With


                With ctlFooterTemplateSelector
                    .ModuleID = ModuleId
                    .SubPath = "ArticleListFooterTemplate"
                    .Settings = Settings
                    .DefaultTemplate = String.Empty
                    .TemplateTextSetting = "FooterTemplate"
                    .TemplateTypeSetting = "FooterTemplateTypeSetting"
                    .TemplateFileSetting = "FooterTemplateFileSetting"
                    .LoadSettings()
                End With

                ' With no stored page size the box shows 10, which is then what gets saved unless
                ' the user changes it.
                txtPageSize.Text = CType(Settings("PageSize"), String)
                If txtPageSize.Text = "" Then
                    txtPageSize.Text = "10"
                End If


                ' Each list is bound before SetSelection runs, so the saved value can be matched
                ' against filled items. The view-page list is bound from the path of the article
                ' view control, and the edit-page list from the portal and this module.
                pubModule.BindTabs(PortalId, cboTabs, "DesktopModules/DNNArticle/ViewDNNArticle.ascx")
                pubModule.SetSelection(Settings, "ViewTab", cboTabs)
                pubModule.BindEditTabs(PortalId, ModuleId, cboEditTabs)
                pubModule.SetSelection(Settings, "EditTab", cboEditTabs)

                pubModule.SetCheckBox(Settings, "EnablePage", chkEnablePage, True)
                pubModule.SetCheckBox(Settings, "AllowComment", chkEnableComment, True)
                pubModule.SetCheckBox(Settings, "AllowRating", chkEnableRating, True)
                pubModule.SetCheckBox(Settings, "AllowMultiComment", chkMultiComment, False)
                pubModule.SetCheckBox(Settings, "AllowMultiRating", chkMultiRating, False)

                pubModule.SetCheckBox(Settings, "DisplayCategory", chkDisplayCategory, True)
                pubModule.SetCheckBox(Settings, "SEOFriendly", chkSEOFriendly, True)

                pubModule.SetCheckBox(Settings, "EnableRSS", chkEnableRSS, True)
                pubModule.SetCheckBox(Settings, "FeaturedFirst", chkShowFeaturedFirst, False)
                ' ShowArticleType takes precedence over the ShowAll key. If ShowArticleType holds
                ' a value that is not among cboDisplayArticles' items, nothing is selected and
                ' ShowAll is not consulted at all.
                If Not Settings("ShowArticleType") Is Nothing AndAlso CType(Settings("ShowArticleType"), String) <> "" Then
                    Dim selectItem As ListItem = cboDisplayArticles.Items.FindByValue(CType(Settings("ShowArticleType"), String))
                    If Not selectItem Is Nothing Then
                        selectItem.Selected = True
                    End If
                ElseIf Not Settings("ShowAll") Is Nothing AndAlso CType(Settings("ShowAll"), String) <> "" Then
                    ' A stored "True" selects DisplayType.All and "False" selects
                    ' DisplayType.ActivedOnly. A value that cannot convert to Boolean throws
                    ' InvalidCastException, which ends filling at this point and goes to the
                    ' handler at the end.
                    If CType(Settings("ShowAll"), Boolean) = True Then
                        cboDisplayArticles.SelectedValue = DisplayType.All.ToString
                    Else
                        cboDisplayArticles.SelectedValue = DisplayType.ActivedOnly.ToString
                    End If
                End If
                pubModule.SetCheckBox(Settings, "ShowALLArticles", chkDisplayAll, False)
                pubModule.SetCheckBox(Settings, "EnableCaptcha", chkEnableCaptcha, True)
                pubModule.SetCheckBox(Settings, "ShowMyArticles", chkShowMyArticles, True)

                pubModule.SetCheckBox(Settings, "AutoApproveComment", chkAutoapprovecomment, False)
                pubModule.SetSelection(Settings, "OrderField", cboOrderField)
                pubModule.SetSelection(Settings, "Order", cboOrder)
                pubModule.SetSelection(Settings, "Navtype", cboPageControlType)


                ' Each InitRole call takes the stored role string and the portal, and sets up the
                ' given role list from them.
                pubModule.InitRole(CType(Settings("ApproveCommentRoles"), String), chkApproveCommentRoles, PortalId)

                pubModule.SetCheckBox(Settings, "AutoApprove", chkAutoApproved, False)
                pubModule.SetCheckBox(Settings, "IsSendEmail", chkEmailAlert, False)
                pubModule.SetCheckBox(Settings, "ExpandComment", chkExpandComment, True)

                txtEmail.Text = CType(Settings("Email"), String)
                txtEmailSubject.Text = CType(Settings("EmailSubject"), String)
                ' Like the other subject and template boxes below, an empty stored value is
                ' replaced with localized default text, so saving without edits stores that
                ' default.
                If txtEmailSubject.Text = "" Then txtEmailSubject.Text = Localization.GetString("DefaultEmailSubject.Text", LocalResourceFile)
                txtNumber.Text = CType(Settings("TopNumber"), String)

                txtRepeatColumn.Text = CType(Settings("RepeatColumn"), String)
                pubModule.SetCheckBox(Settings, "EnableCommentEmailAlert", chkEnalbeCommentEmailAlert, True)
                pubModule.SetCheckBox(Settings, "EnableCommentEmailAlertToAuthor", chkEnalbeCommentEmailAlertToAuthor, True)

                'Comment Template
                ctlCommentTemplateSelector.ModuleID = ModuleId
                ctlCommentTemplateSelector.Settings = Settings
                ctlCommentTemplateSelector.SubPath = "CommentTemplate"
                ctlCommentTemplateSelector.DefaultTemplate = Localization.GetString("CommentTemplate", LocalResourceFile)
                ctlCommentTemplateSelector.TemplateTextSetting = "CommentTemplate"
                ctlCommentTemplateSelector.TemplateTypeSetting = "CommentTemplateTemplateTypeSetting"
                ctlCommentTemplateSelector.TemplateFileSetting = "CommentTemplateTemplateFileSetting"
                ctlCommentTemplateSelector.LoadSettings()
                txtCommentEmailAddress.Text = CType(Settings("CommentEmailAddress"), String)
                txtCommentEmailTemplate.Text = CType(Settings("CommentEmailTemplate"), String)
                If txtCommentEmailTemplate.Text = "" Then txtCommentEmailTemplate.Text = Localization.GetString("EmailTemplate", LocalResourceFile)
                txtCommentEmailSubject.Text = CType(Settings("CommentEmailSubject"), String)
                If txtCommentEmailSubject.Text = "" Then txtCommentEmailSubject.Text = Localization.GetString("NewComment", LocalResourceFile)
                ' The roles that may comment are initialised the same way as the approve-comment
                ' roles above.
                pubModule.InitRole(CType(Settings("CommentRoles"), String), chkCommentRoles, PortalId)

                ' The directory list must be bound before the saved default path is looked up. The
                ' stored path is selected only when it matches an item; otherwise no saved
                ' directory is selected.
                BindDirectory()
                Dim defaultDirectory As String = CType(Settings("UploadFileDefaultPath"), String)
                If Not ddlDirectory.Items.FindByValue(defaultDirectory) Is Nothing Then ddlDirectory.Items.FindByValue(defaultDirectory).Selected = True
                pubModule.SetCheckBox(Settings, "CheckPermission", chkCheckPermission, False)
                pubModule.SetCheckBox(Settings, "AllUserSelecteFile", chkAllUserSelecteFile, False)


                pubModule.SetSelection(Settings, "RepeatLayout", cboRepeatLayout)
                pubModule.SetCheckBox(Settings, "HideAttachedFileURL", chkHideAttachedFileURL, True)
                pubModule.SetCheckBox(Settings, "EnablePrint", chkEnablePrint, True)
                pubModule.SetCheckBox(Settings, "AuthorCanEdit", chkAuthorCanEdit, True)


                'Set Files
                LoadFiles(cboPageTemplate)

                pubModule.SetSelection(Settings, "RepeatDirection", cboRepeatDirection)


                'permission of extra service
                pubModule.SetCheckBox(Settings, "AllowPage", chkAllowPage, True)
                pubModule.SetCheckBox(Settings, "AllowRelatedArticle", chkAllowRelatedArticle, True)
                pubModule.SetCheckBox(Settings, "AllowSetPermission", chkAllowSetPermission, True)
                pubModule.SetCheckBox(Settings, "AllowAttachment", chkAllowAttachment, True)
                pubModule.SetCheckBox(Settings, "AllowSEO", chkAllowSEO, True)
                pubModule.SetCheckBox(Settings, "AllowImage", chkAllowImage, True)
                pubModule.SetCheckBox(Settings, "AllowRelatedURL", chkAllowRelatedURL, True)
                pubModule.SetCheckBox(Settings, "AllowExtraField", chkAllowExtraField, True)

                ' An empty attachment template is replaced with the localized AttachmentTemplate
                ' text.
                txtAttachmentTemplate.Text = CType(Settings("AttachmentTemplate"), String)
                If txtAttachmentTemplate.Text = "" Then txtAttachmentTemplate.Text = Localization.GetString("AttachmentTemplate", LocalResourceFile)

                'Add Tag cloud
                pubModule.BindModules(Me.PortalId, cboTagCloudModule, "desktopmodules/DNNArticleTagCloud/DNNArticleTagCloud.ascx")
                ' The tag cloud list is bound with modules of the tag cloud control path in this
                ' portal, then the saved module is selected.
                pubModule.SetSelection(Me.Settings, "SelectedTagCloudModule", cboTagCloudModule)
                txtApprovedArticleEmailSubjectToAuthor.Text = CType(Settings("ApprovedArticleEmailSubjectToAuthor"), String)
                If txtApprovedArticleEmailSubjectToAuthor.Text = "" Then txtApprovedArticleEmailSubjectToAuthor.Text = Localization.GetString("DefaultApprovedArticleEmailSubjectToAuthor", Me.LocalResourceFile)
                txtApprovedArticleEmailTemplateToAuthor.Text = CType(Settings("ApprovedArticleEmailTemplateToAuthor"), String)
                If txtApprovedArticleEmailTemplateToAuthor.Text = "" Then txtApprovedArticleEmailTemplateToAuthor.Text = Localization.GetString("DefaultApprovedArticleEmailTemplateToAuthor", Me.LocalResourceFile)

                txtNewArticleEmailSubjectToAuthor.Text = CType(Settings("NewArticleEmailSubjectToAuthor"), String)
                If txtNewArticleEmailSubjectToAuthor.Text = "" Then txtNewArticleEmailSubjectToAuthor.Text = Localization.GetString("DefaultNewArticleEmailSubjectToAuthor", Me.LocalResourceFile)
                txtNewArticleEmailTemplateToAuthor.Text = CType(Settings("NewArticleEmailTemplateToAuthor"), String)
                If txtNewArticleEmailTemplateToAuthor.Text = "" Then txtNewArticleEmailTemplateToAuthor.Text = Localization.GetString("DefaultNewArticleEmailTemplateToAuthor", Me.LocalResourceFile)

                pubModule.SetCheckBox(Settings, "FilterJavascript", chkFilterjavascript, True)
                txtAttachementListRepeatColumn.Text = CType(Settings("AttachmentListRepeatColumn"), String)
                ' This SetSelection overload takes a fourth string, here "1" and below "1" and
                ' "0", besides the key and the list.
                pubModule.SetSelection(Settings, "AttachmentListRepeatDirection", cboAttachmentListRepeatDirection, "1")
                ' SetText returns the text to show for the given key and label name; it is passed
                ' the key twice.
                txtAttachmentLabelCSS.Text = pubModule.SetText(Settings, "AttachmentLabelCSS", "AttachmentLabelCSS")
                txtAttachmentLabelText.Text = pubModule.SetText(Settings, "AttachmentLabelText", "AttachmentLabelText")
                txtAttachmentListCSS.Text = pubModule.SetText(Settings, "AttachmentListCSS", "AttachmentListCSS")

                txtRelatedArticleLabelCSS.Text = pubModule.SetText(Settings, "RelatedArticleLabelCSS", "RelatedArticleLabelCSS")
                txtRelatedArticleLabelText.Text = pubModule.SetText(Settings, "RelatedArticleLabelText", "RelatedArticleLabelText")
                txtRelatedArticleListCSS.Text = pubModule.SetText(Settings, "RelatedArticlelistCSS", "RelatedArticlelistCSS")
                pubModule.SetSelection(Settings, "RelatedArticleListRepeatDirection", cboRelatedArticleListRepeatDirection, "1")
                txtRelatedArticleListRepeatColumn.Text = CType(Settings("RelatedArticleListRepeatColumn"), String)
                pubModule.SetSelection(Settings, "TagEnter", cboTatEnter, "0")

                pubModule.InitRole(CType(Settings("ContentManagementRoles"), String), chkContentManagementRoles, PortalId)
                pubModule.InitRole(CType(Settings("LayoutDesignerRoles"), String), chkLayoutDesignerRoles, PortalId)

                ' ShowMeToRoles takes precedence. When it is empty, the ShowOnlyToAdmin key
                ' decides. For example, ShowMeToRoles "" with ShowOnlyToAdmin "True" gives the
                ' portal's administrator role name, while ShowOnlyToAdmin "" or "False" gives "All
                ' Users". A ShowOnlyToAdmin value that is neither empty nor convertible to Boolean
                ' throws and is handled at the end.
                str = CType(Settings("ShowMeToRoles"), String)
                If str = "" Then
                    If CType(Settings("ShowOnlyToAdmin"), String) <> "" AndAlso CType(Settings("ShowOnlyToAdmin"), Boolean) = True Then
                        str = PortalSettings.AdministratorRoleName
                    Else
                        str = "All Users"
                    End If
                End If
                pubModule.InitRole(str, chkShowMeToRoles, PortalId)

                txtDefaultContentTemplate.Text = CType(Settings("DefaultContentTemplate"), String)

                ' The RSS settings child control is handed the same Settings collection and reads
                ' its own keys from it.
                RssSettings.GetData(Settings)
                txtMaxVersionNumber.Text = CType(Settings("MaxVersionNumber"), String)
                pubModule.SetCheckBox(Settings, "AllowVersion", chkAllowVersion, True)


                pubModule.SetCheckBox(Settings, "EnableMultiLanguage", chkEnableMultiLanguage, False)
                ' This list is bound with pages that hold the multi-language editor control.
                pubModule.BindTabs(PortalId, cboMultiLanguageEditorPage, "DesktopModules/DNNArticleMultiLanguageEditor/DNNArticleMultiLanguages.ascx")

                ' When binding leaves exactly one item in the editor-page list, the whole
                ' multi-language row is hidden. The saved selection is still applied to the hidden
                ' list.
                If cboMultiLanguageEditorPage.Items.Count = 1 Then
                    trMultiLanguage.Visible = False
                End If
                pubModule.SetSelection(Settings, "EditorOfMultiLanguage", cboMultiLanguageEditorPage)

                ' The language list is filled before the saved default language is selected in it.
                BindLanguages(cboDefaultLanguage)
                pubModule.SetSelection(Settings, "DefaultLanguage", cboDefaultLanguage)


                txtCommentFromEmailAddress.Text = CType(Settings("CommentFromEmailAddress"), String)
                If txtCommentFromEmailAddress.Text = "" Then
                    ' Without a stored sender address, the portal's own email address is shown as
                    ' the default.
                    txtCommentFromEmailAddress.Text = Me.PortalSettings.Email
                End If

                pubModule.SetSelection(Settings, "RelatedArticleListRepeatLayout", cboRelatedArticleListRepeatLayout)

                pubModule.SetCheckBox(Settings, "TokenUser", chkTokenUser, False)
                txtTagNumber.Text = CType(Settings("TagNumber"), String)
                txtTagSpliter.Text = CType(Settings("TagFilter"), String)
                ' An empty tag separator defaults to a comma.
                If txtTagSpliter.Text = "" Then
                    txtTagSpliter.Text = ","
                End If
                txtTextofNewContent.Text = CType(Settings("NewContent"), String)


                pubModule.SetCheckBox(Settings, "DisableCapchaForLoginUser", chkDisableCaptchaForLoginUser, True)
                pubModule.SetCheckBox(Settings, "AutoFillSEOFields", chkAutoFillSEOField, False)
                txtSEOTitleTemplate.Text = CType(Settings("SEOTitleTemplate"), String)
                ' The SEO title and description boxes default to the literal token templates
                ' "[TITLE]" and "[DESCRIPTION:255]" when nothing is stored.
                If txtSEOTitleTemplate.Text = "" Then
                    txtSEOTitleTemplate.Text = "[TITLE]"
                End If
                txtSEODescriptionTemplate.Text = CType(Settings("SEODescriptionTemplate"), String)
                If txtSEODescriptionTemplate.Text = "" Then
                    txtSEODescriptionTemplate.Text = "[DESCRIPTION:255]"
                End If

                pubModule.SetCheckBox(Settings, "isUsingAdminSin", chkUsingAdminSkin, True)
                pubModule.SetCheckBox(Settings, "AutoUpdateSEOFields", chkAutoUpdateSEOField, True)
                pubModule.SetCheckBox(Settings, "ShowEditIcon", chkShowEditIcon, True)

                txtReplaceArticlesWith.Text = CType(Settings("ReplaceArticlesWith"), String)
                txtReplaceArticleWith.Text = CType(Settings("ReplaceArticleWith"), String)
                txtReplaceCategoryWith.Text = CType(Settings("ReplaceCategoryWith"), String)
                txtReplaceCategoriesWith.Text = CType(Settings("ReplaceCategoriesWith"), String)

                ' The journal integration row is shown and its fields filled only when
                ' GetActiveSocialStatus returns a value above zero for this portal. Otherwise the
                ' row is hidden and its check box, text box and list are left unfilled.
                If pubModule.GetActiveSocialStatus(PortalId) > 0 Then
                    trIntegratedWithActiveSocialJournal.Visible = True
                    pubModule.SetCheckBox(Settings, "IntegrateWithActiveSocial", chkIntegrateWithActiveSocialJournal, False)
                    txtGUIDCreateArticle.Text = CType(Settings("GUIDCreateGroup"), String)
                    pubModule.SetSelection(Settings, "ASJouralSecurity", cboSecuritySettings)
                Else
                    trIntegratedWithActiveSocialJournal.Visible = False
                End If
                txtSearchIndexNumber.Text = CType(Settings("SearchIndexNumber"), String)

                ' The subscribe role list is set up from the stored role string. The subject
                ' defaults to "[TITLE]" and the body to "[TITLE]<br/>[CONTENT]".
                pubModule.InitRole(CType(Settings("EmailSubscribeRole"), String), cboSubScribeRole, PortalId)
                txtScribeEmailSubject.Text = CType(Settings("EmailSubscribeSubjectTemplate"), String)
                If txtScribeEmailSubject.Text = "" Then
                    txtScribeEmailSubject.Text = "[TITLE]"
                End If
                txtScribeEmailTemplate.Text = CType(Settings("EmailSubscribeBodyTemplate"), String)
                If txtScribeEmailTemplate.Text = "" Then
                    txtScribeEmailTemplate.Text = "[TITLE]<br/>[CONTENT]"
                End If

                ' The CSS file list is bound before the saved list stylesheet is selected in it.
                pubModule.BindCSSFile(ddlCSS)
                pubModule.SetSelection(Settings, "ArticleListCSSFile", ddlCSS)


                txtTemplateArticleID.Text = CType(Settings("TemplateArticleID"), String)

                pubModule.SetCheckBox(Settings, "TrackLinkClicks", chkTrackLinkClicks, False)

                pubModule.SetCheckBox(Settings, "RefreshTrackLinkClicks", chkRefreshTrackURL, False)

                ' The S3 check box and the three S3 text boxes are filled directly from their
                ' stored keys, with no defaults.
                pubModule.SetCheckBox(Settings, "EnableS3", chkEnableS3, False)
                txtAccessKey.Text = CType(Settings("S3AccessKey"), String)
                txtSecurityKey.Text = CType(Settings("S3SecurityKey"), String)
                txtBulk.Text = CType(Settings("S3Bluk"), String)


                pubModule.SetCheckBox(Settings, "ShowContentInPage", chkShowContentToPages, True)

            End If
        Catch exc As Exception
            ' Any exception in the block lands here, so controls after the failing statement keep
            ' their markup defaults. The error is passed, with this control, to DotNetNuke's
            ' module load exception processing rather than being rethrown.
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub


#End Region
End Class
