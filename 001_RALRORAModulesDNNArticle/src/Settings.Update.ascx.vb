' Persists the module's settings form. UpdateSettings writes each control's value to a module
' setting keyed by name, and hands template selectors, RSS and S3 fields to their own savers. Role
' and user lists go to helpers that flatten them into strings. Checkboxes are stored as the text
' "True" or "False", drop-downs as their SelectedValue and text boxes as typed. InitUser and
' UpdateUser share one semicolon-separated user ID format, so a stored list reads back into a dual
' list. BindDirectory, LoadFolders, LoadFiles and BindLanguages fill drop-downs, and LoadFiles
' restores the saved PaginationTemplate choice.
Imports DotNetNuke
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Common

Partial Class Settings
    Inherits Entities.Modules.ModuleSettingsBase

    ''' <summary>
    ''' Settings are written one at a time in this order. If any call throws, the catch passes the
    ''' exception to DotNetNuke's module exception handling. Settings written before the failure
    ''' stay saved and the rest keep their old values. Nothing is validated here: numeric boxes such
    ''' as PageSize, TopNumber or RepeatColumn are stored as the raw text entered.
    ''' </summary>
    Public Overrides Sub UpdateSettings()
        Try
            Dim objModules As New ModuleController

            ' Each template selector control saves its own choice before the plain key/value
            ' settings below are written.
            ctlTemplateSelector.SaveSettings()
            ctlViewTemplateSelector.SaveSettings()
            ctlRelatedArticlesTemplate.SaveSettings()
            ctlEmailTemplateSelector.SaveSettings()
            ctlCommentTemplateSelector.SaveSettings()

            ' UpdateModuleSetting stores one string per key for this ModuleId, and
            ' Checked.ToString() makes the checkbox keys hold "True" or "False".
            objModules.UpdateModuleSetting(ModuleId, "PageSize", txtPageSize.Text)
            objModules.UpdateModuleSetting(ModuleId, "EnablePage", chkEnablePage.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowComment", chkEnableComment.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowMultiComment", chkMultiComment.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowMultiRating", chkMultiRating.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowRating", chkEnableRating.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "DisplayCategory", chkDisplayCategory.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "ShowArticleType", cboDisplayArticles.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "ShowALLArticles", chkDisplayAll.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "OrderField", cboOrderField.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "Order", cboOrder.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "Navtype", cboPageControlType.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "IsSendEmail", chkEmailAlert.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "SEOFriendly", chkSEOFriendly.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "EnableRSS", chkEnableRSS.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "Email", txtEmail.Text) 'email set
            objModules.UpdateModuleSetting(ModuleId, "EmailSubject", txtEmailSubject.Text) 'email subject
            objModules.UpdateModuleSetting(ModuleId, "ViewTab", cboTabs.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "AutoApproveComment", chkAutoapprovecomment.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AutoApprove", chkAutoApproved.Checked.ToString()) '2008-03-31
            objModules.UpdateModuleSetting(ModuleId, "ShowMyArticles", chkShowMyArticles.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "CommentEmailAddress", txtCommentEmailAddress.Text)
            objModules.UpdateModuleSetting(ModuleId, "CommentEmailTemplate", txtCommentEmailTemplate.Text)
            objModules.UpdateModuleSetting(ModuleId, "CommentEmailSubject", txtCommentEmailSubject.Text)
            objModules.UpdateModuleSetting(ModuleId, "EnableCommentEmailAlert", chkEnalbeCommentEmailAlert.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "EnableCommentEmailAlertToAuthor", chkEnalbeCommentEmailAlertToAuthor.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "ExpandComment", chkExpandComment.Checked.ToString())

            ' UpdateRole turns each role checkbox list into a single string. The key names matter
            ' beyond this page: for example, TagList reads ContentManagementRoles to decide who
            ' may open it.
            UpdateRole("CommentRoles", chkCommentRoles)
            UpdateRole("ApproveCommentRoles", chkApproveCommentRoles)

            objModules.UpdateModuleSetting(ModuleId, "TopNumber", txtNumber.Text)
            objModules.UpdateModuleSetting(ModuleId, "RepeatColumn", txtRepeatColumn.Text)

            objModules.UpdateModuleSetting(ModuleId, "EnableCaptcha", chkEnableCaptcha.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "UploadFileDefaultPath", ddlDirectory.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "CheckPermission", chkCheckPermission.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "AllUserSelecteFile", chkAllUserSelecteFile.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "RepeatLayout", cboRepeatLayout.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "HideAttachedFileURL", chkHideAttachedFileURL.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "EnablePrint", chkEnablePrint.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "AuthorCanEdit", chkAuthorCanEdit.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "EditTab", cboEditTabs.SelectedValue)

            ' PaginationTemplate holds the module-relative file path built by AddFileToCbo, or an
            ' empty string for the "<default>" entry. LoadFiles reads this same key to reselect
            ' the choice.
            objModules.UpdateModuleSetting(ModuleId, "PaginationTemplate", cboPageTemplate.SelectedValue)

            objModules.UpdateModuleSetting(ModuleId, "FeaturedFirst", chkShowFeaturedFirst.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "RepeatDirection", cboRepeatDirection.SelectedValue)

            objModules.UpdateModuleSetting(ModuleId, "AllowPage", chkAllowPage.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowRelatedArticle", chkAllowRelatedArticle.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowSetPermission", chkAllowSetPermission.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowAttachment", chkAllowAttachment.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowSEO", chkAllowSEO.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowImage", chkAllowImage.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowRelatedURL", chkAllowRelatedURL.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AllowExtraField", chkAllowExtraField.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AttachmentTemplate", txtAttachmentTemplate.Text)
            objModules.UpdateModuleSetting(ModuleId, "SelectedTagCloudModule", cboTagCloudModule.SelectedValue)

            objModules.UpdateModuleSetting(ModuleId, "ApprovedArticleEmailSubjectToAuthor", txtApprovedArticleEmailSubjectToAuthor.Text)
            objModules.UpdateModuleSetting(ModuleId, "ApprovedArticleEmailTemplateToAuthor", txtApprovedArticleEmailTemplateToAuthor.Text)
            objModules.UpdateModuleSetting(ModuleId, "NewArticleEmailSubjectToAuthor", txtNewArticleEmailSubjectToAuthor.Text)
            objModules.UpdateModuleSetting(ModuleId, "NewArticleEmailTemplateToAuthor", txtNewArticleEmailTemplateToAuthor.Text)

            ' Removes this tab's and module's paging and catalog entries from session, so the next
            ' request starts without them. See ClearSession for the key format.
            ClearSession()

            objModules.UpdateModuleSetting(ModuleId, "FilterJavascript", chkFilterjavascript.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AttachmentListCSS", txtAttachmentListCSS.Text)
            objModules.UpdateModuleSetting(ModuleId, "AttachmentLabelCSS", txtAttachmentLabelCSS.Text)
            objModules.UpdateModuleSetting(ModuleId, "AttachmentLabelText", txtAttachmentLabelText.Text)
            objModules.UpdateModuleSetting(ModuleId, "AttachmentListRepeatColumn", txtAttachementListRepeatColumn.Text)
            objModules.UpdateModuleSetting(ModuleId, "AttachmentListRepeatDirection", cboAttachmentListRepeatDirection.SelectedValue)

            objModules.UpdateModuleSetting(ModuleId, "RelatedArticleLabelText", txtRelatedArticleLabelText.Text)
            objModules.UpdateModuleSetting(ModuleId, "RelatedArticleLabelCSS", txtRelatedArticleLabelCSS.Text)
            objModules.UpdateModuleSetting(ModuleId, "RelatedArticlelistCSS", txtRelatedArticleListCSS.Text)
            objModules.UpdateModuleSetting(ModuleId, "RelatedArticleListRepeatColumn", txtRelatedArticleListRepeatColumn.Text)
            objModules.UpdateModuleSetting(ModuleId, "RelatedArticleListRepeatDirection", cboRelatedArticleListRepeatDirection.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "TagEnter", cboTatEnter.SelectedValue)


            UpdateRole("ContentManagementRoles", chkContentManagementRoles)
            UpdateRole("LayoutDesignerRoles", chkLayoutDesignerRoles)
            UpdateRole("ShowMeToRoles", chkShowMeToRoles)
            objModules.UpdateModuleSetting(ModuleId, "DefaultContentTemplate", txtDefaultContentTemplate.Text)

            ' The RssSettings control saves the RSS options itself under the same ModuleId.
            RssSettings.SaveData(ModuleId)

            objModules.UpdateModuleSetting(ModuleId, "MaxVersionNumber", txtMaxVersionNumber.Text)
            objModules.UpdateModuleSetting(ModuleId, "AllowVersion", chkAllowVersion.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "EnableMultiLanguage", chkEnableMultiLanguage.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "DefaultLanguage", cboDefaultLanguage.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "EditorOfMultiLanguage", cboMultiLanguageEditorPage.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "CommentFromEmailAddress", txtCommentFromEmailAddress.Text)

            objModules.UpdateModuleSetting(ModuleId, "RelatedArticleListRepeatLayout", cboRelatedArticleListRepeatLayout.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "TokenUser", chkTokenUser.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "TagNumber", txtTagNumber.Text.ToString())
            objModules.UpdateModuleSetting(ModuleId, "TagFilter", txtTagSpliter.Text)
            objModules.UpdateModuleSetting(ModuleId, "NewContent", txtTextofNewContent.Text)
            objModules.UpdateModuleSetting(ModuleId, "DisableCapchaForLoginUser", chkDisableCaptchaForLoginUser.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AutoFillSEOFields", chkAutoFillSEOField.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "SEOTitleTemplate", txtSEOTitleTemplate.Text)
            objModules.UpdateModuleSetting(ModuleId, "SEODescriptionTemplate", txtSEODescriptionTemplate.Text)
            objModules.UpdateModuleSetting(ModuleId, "isUsingAdminSin", chkUsingAdminSkin.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "AutoUpdateSEOFields", chkAutoUpdateSEOField.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "ShowEditIcon", chkShowEditIcon.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "ReplaceArticlesWith", txtReplaceArticlesWith.Text)
            objModules.UpdateModuleSetting(ModuleId, "ReplaceArticleWith", txtReplaceArticleWith.Text)
            objModules.UpdateModuleSetting(ModuleId, "ReplaceCategoriesWith", txtReplaceCategoriesWith.Text)
            objModules.UpdateModuleSetting(ModuleId, "ReplaceCategoryWith", txtReplaceCategoryWith.Text)

            ' These three settings are written only when pubModule.GetActiveSocialStatus returns a
            ' positive value for this portal. Otherwise whatever was stored before is left
            ' unchanged.
            If pubModule.GetActiveSocialStatus(Me.PortalId) > 0 Then
                objModules.UpdateModuleSetting(ModuleId, "IntegrateWithActiveSocial", chkIntegrateWithActiveSocialJournal.Checked.ToString())
                objModules.UpdateModuleSetting(ModuleId, "GUIDCreateGroup", txtGUIDCreateArticle.Text)
                objModules.UpdateModuleSetting(ModuleId, "ASJouralSecurity", cboSecuritySettings.SelectedValue)
            End If

            objModules.UpdateModuleSetting(ModuleId, "SearchIndexNumber", txtSearchIndexNumber.Text)
            objModules.UpdateModuleSetting(ModuleId, "EmailSubscribeRole", cboSubScribeRole.SelectedValue)
            objModules.UpdateModuleSetting(ModuleId, "EmailSubscribeSubjectTemplate", txtScribeEmailSubject.Text)
            objModules.UpdateModuleSetting(ModuleId, "EmailSubscribeBodyTemplate", txtScribeEmailTemplate.Text)
            objModules.UpdateModuleSetting(ModuleId, "ArticleListCSSFile", ddlCSS.SelectedValue)

            ' The header and footer template selectors save themselves here, after the selectors
            ' saved at the top.
            ctlHeaderTemplateSelector.SaveSettings()
            ctlFooterTemplateSelector.SaveSettings()
            objModules.UpdateModuleSetting(ModuleId, "TemplateArticleID", txtTemplateArticleID.Text.ToString())

            objModules.UpdateModuleSetting(ModuleId, "TrackLinkClicks", chkTrackLinkClicks.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "RefreshTrackLinkClicks", chkRefreshTrackURL.Checked.ToString())

            objModules.UpdateModuleSetting(ModuleId, "ShowContentInPage", chkShowContentToPages.Checked.ToString())
            ' SaveS3Settings has its own Try/Catch, so an error inside it is handled there and
            ' does not reach the catch below.
            SaveS3Settings()

        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Asks pubModule.GetRoleFromControl to turn the checked roles of ctl into one string, passing
    ''' the portal's administrator role name, and stores the result under strKey.
    ''' </summary>
    Private Sub UpdateRole(ByVal strKey As String, ByVal ctl As CheckBoxList)
        Dim objModules As New ModuleController

        Dim strReturn As String = pubModule.GetRoleFromControl(ctl, PortalSettings.AdministratorRoleName.ToString())
        objModules.UpdateModuleSetting(ModuleId, strKey, strReturn)

    End Sub
    ''' <summary>
    ''' Fills a dual list from all portal users. Each user becomes a ListItem of DisplayName and
    ''' UserID, and IDs found in the setting strKey move from Available to Assigned. The stored
    ''' format is the one UpdateUser writes, " id;" per user.
    ''' </summary>
    Private Sub InitUser(ByVal strKey As String, ByVal ctl As UI.UserControls.DualListControl)

        Dim dic As New ArrayList
        Dim users As ArrayList = DotNetNuke.Entities.Users.UserController.GetUsers(PortalId)
        For Each user As DotNetNuke.Entities.Users.UserInfo In users
            dic.Add(New ListItem(user.DisplayName, user.UserID.ToString()))
        Next

        Dim str As String = ""
        If (Settings(strKey) IsNot Nothing) Then
            str = CType(Settings(strKey), String)
        End If

        Dim assign As New ArrayList
        ' Splitting " 3; 7;" gives " 3", " 7" and a trailing "". The empty piece is skipped, and
        ' the others are trimmed to "3" and "7" before matching.
        Dim users1 As Array = Split(str, ";")
        For Each user As String In users1
            If user <> "" Then
                ' Removing u from dic inside this For Each works only because Exit For follows at
                ' once, before the enumerator moves on. An ID with no matching user is dropped. A
                ' repeated ID matches nothing the second time, because its item was already moved.
                For Each u As ListItem In dic
                    If u.Value = user.Trim() Then
                        assign.Add(u)
                        dic.Remove(u)
                        Exit For
                    End If
                Next
            End If
        Next
        ' Available ends up holding only users that were not assigned, so no user appears in both
        ' lists.
        ctl.Available = dic
        ctl.Assigned = assign
    End Sub
    ''' <summary>
    ''' Serialises Assigned as " value;" per item: for example, IDs 3 and 7 give " 3; 7;", and an
    ''' empty list stores an empty string. InitUser reverses this by splitting on ";" and trimming.
    ''' </summary>
    Private Sub UpdateUser(ByVal strKey As String, ByVal ctl As UI.UserControls.DualListControl)
        Dim objModules As New ModuleController
        Dim str As String = ""
        For Each user As ListItem In ctl.Assigned
            str &= " " & user.Value & ";"
        Next
        objModules.UpdateModuleSetting(ModuleId, strKey, str)
    End Sub
    ''' <summary>
    ''' Runs on every Init, before Load. Permission definitions are initialised first, then
    ''' permissions for this portal and module are updated through DNNArticlePermission.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        DNNArticlePermission.InitPermission()
        DNNArticlePermission.UpdatePermissions(PortalId, ModuleId)

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Public Sub SaveS3Settings()
        Try
            Dim objModules As New DotNetNuke.Entities.Modules.ModuleController

            ' EnableS3 is stored as "True" or "False". The three text fields are saved exactly as
            ' typed under their keys, including the key S3Bluk.
            objModules.UpdateModuleSetting(ModuleId, "EnableS3", chkEnableS3.Checked.ToString())
            objModules.UpdateModuleSetting(ModuleId, "S3Bluk", txtBulk.Text)
            objModules.UpdateModuleSetting(ModuleId, "S3AccessKey", txtAccessKey.Text)
            objModules.UpdateModuleSetting(ModuleId, "S3SecurityKey", txtSecurityKey.Text)
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds ddlDirectory from the portal's home directory on disk. An item "Root" with an empty
    ''' value comes first, followed by each subfolder LoadFolders finds.
    ''' </summary>
    Private Sub BindDirectory()
        Dim strFolder As String = Request.MapPath(PortalSettings.HomeDirectory)

        'clear items
        ddlDirectory.Items.Clear()

        Dim li As New ListItem
        li.Text = "Root"
        li.Value = String.Empty

        ddlDirectory.Items.Add(li)

        Dim rootdirinfo As New IO.DirectoryInfo(strFolder)

        LoadFolders(rootdirinfo)

    End Sub
    ''' <summary>
    ''' Adds each subfolder of ChildDir depth first, so every folder is followed at once by its own
    ''' descendants. AbsEOPPath is ChildDir's physical path with the home directory's physical path
    ''' cut off the front. Text is the relative path and Value is the same path with a trailing "/",
    ''' with backslashes turned into "/". With an empty AbsEOPPath, folder Images gives "/Images",
    ''' which loses its leading slash: text "Images", value "Images/".
    ''' </summary>
    Private Sub LoadFolders(ByVal ChildDir As IO.DirectoryInfo)

        Dim subDirs As IO.DirectoryInfo
        Dim rootdirinfo As String = Request.MapPath(PortalSettings.HomeDirectory)
        Dim AbsEOPPath As String = ChildDir.FullName.Substring(rootdirinfo.Length)
        Dim subdir As IO.DirectoryInfo = ChildDir

        Dim dirs As IO.DirectoryInfo() = subdir.GetDirectories

        For Each subDirs In dirs
            Dim li As New ListItem
            Dim folderText As String = AbsEOPPath & "/" & subDirs.Name
            If folderText.StartsWith("/") Then folderText = folderText.Remove(0, 1)
            Dim folderValue As String = folderText & "/"
            li.Text = folderText.Replace("\", "/")
            li.Value = folderValue.Replace("\", "/")
            ddlDirectory.Items.Add(li)
            ' Recursion happens only for folders that have subfolders of their own.
            If subDirs.GetDirectories.Length > 0 Then
                LoadFolders(subDirs)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Session keys combine TabId, ModuleId and a suffix: for example, TabId 5 and ModuleId 12 give
    ''' "5_12_CurPage" and "5_12_CurCatalog".
    ''' </summary>
    Private Sub ClearSession()
        Session.Remove(Me.TabId.ToString() & "_" & Me.ModuleId.ToString() & "_CurPage")
        Session.Remove(Me.TabId.ToString() & "_" & Me.ModuleId.ToString() & "_CurCatalog")

    End Sub

    '2009/02/03
    Private Sub LoadFiles(ByVal cbofiles As DropDownList)
        ' Lists the .txt files in the module's ArticlePaginationTemplate folder after a
        ' "<default>" entry with an empty value. It then selects whatever PaginationTemplate holds
        ' via pubModule.SetSelection.
        Dim strTemplate As String = Request.MapPath(Me.ModulePath & "ArticlePaginationTemplate")
        Dim dirTemplate As New IO.DirectoryInfo(strTemplate)
        cbofiles.Items.Clear()
        cbofiles.Items.Add(New ListItem("<default>", ""))
        AddFileToCbo(dirTemplate.GetFiles("*.txt"), cbofiles)

        pubModule.SetSelection(Settings, "PaginationTemplate", cbofiles)
    End Sub
    Private Sub AddFileToCbo(ByVal Files() As IO.FileInfo, ByVal cbolist As DropDownList)
        Dim fi As IO.FileInfo
        Dim li As ListItem
        For Each fi In Files
            ' Text is the bare file name. Value is the module-relative path, ModulePath &
            ' "ArticlePaginationTemplate/" & the name, which is what UpdateSettings stores for
            ' PaginationTemplate.
            li = New ListItem(fi.Name, ModulePath & "ArticlePaginationTemplate/" & fi.Name)
            cbolist.Items.Add(li)

        Next
    End Sub
    '2008-03-31
    Private Sub BindLanguages(ByVal cboLanguage As DropDownList)

        ' pubModule.LoadLanguage loads the language choices for this portal, with an empty string
        ' as the third argument.
        pubModule.LoadLanguage(cboLanguage, Me.PortalSettings, "")

    End Sub

End Class
