Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports System.Web.UI.WebControls
Imports System.Web
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Security
Imports System.Collections.Generic
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.UI

''' <summary>
''' article editor class, used to edit an article
''' </summary>
''' <remarks></remarks>
Partial Public Class EditDNNArticle
    Inherits BaseEditor

#Region "Properties"

#Region "Page -----Private Methods Implement"

    ''' <summary>
    ''' Keeps the Article tab's body text in ViewState so it survives postbacks while another tab is
    ''' showing; it returns "" until first set. mnEdit_MenuItemClick fills it from txtContent when
    ''' the user leaves tab 0, and SaveArticle reads it instead of the editor whenever CurrentView
    ''' is not 0.
    ''' </summary>
    Public Property Content() As String
        Get
            If ViewState("Content") Is Nothing Then
                Return ""
            Else
                Return CType(ViewState("Content"), String)
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("Content") = Value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the summary text in ViewState so it survives postbacks. It is filled from ctlSummary
    ''' when the user leaves tab 0, written back into ctlSummary after every tab switch, and used by
    ''' SaveArticle when another tab is active.
    ''' </summary>
    Public Property Description() As String
        Get
            If ViewState("Description") Is Nothing Then
                Return ""
            Else
                Return CType(ViewState("Description"), String)
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("Description") = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores a string in ViewState and returns "" when nothing has been stored yet.
    ''' </summary>
    Public Property PageContent() As String
        Get
            If ViewState("PageContent") Is Nothing Then
                Return ""
            Else
                Return CType(ViewState("PageContent"), String)
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("PageContent") = Value
        End Set
    End Property

    ''' <summary>
    ''' Index of the active tab, which matches the menu item values: 0 article, 1 pages, 2 related
    ''' articles, 3 versions. It defaults to 0 when ViewState is empty, so the first render and a
    ''' save made before any tab switch both read the editors directly.
    ''' </summary>
    Public Property CurrentView() As Integer
        Get
            If ViewState("CurrentView") Is Nothing Then
                Return 0
            Else
                Return CType(ViewState("CurrentView"), Integer)
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("CurrentView") = Value
        End Set
    End Property

#End Region

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Shared by both cancel/return buttons. ReturnURL is cleared before redirecting so the stored
    ''' value is not reused. Passing True to Redirect ends the current response.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click, cmdReturn1.Click
        Try

            Dim url As String = ReturnURL
            ReturnURL = ""
            Response.Redirect(url, True)

        Catch exc As Exception    ' Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes only when ItemID holds a value, so pressing delete on an unsaved new article just
    ''' returns to ReturnURL. Both delete buttons get a JavaScript confirm dialog in Page_Load, so
    ''' this runs only after the user accepts it.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click, cmdDelete1.Click

        Try

            If Not Null.IsNull(ItemID) Then
                Dim objDnnArticleController As New DNNArticleController
                objDnnArticleController.DeleteDNNArticle(MyModuleID, ItemID)
            End If

            Dim url As String = ReturnURL
            ReturnURL = ""
            Response.Redirect(url, True)

        Catch exc As Exception    ' Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    ''' <summary>
    ''' Saves and stays on the page. The Boolean from SaveArticle is ignored here, so a failed
    ''' validation or a bad expire date re-renders the form with its messages.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click, cmdSave1.Click
        Try
            SaveArticle()


        Catch exc As Exception    ' Module failed to load

            Exceptions.ProcessModuleLoadException(Me, exc)

        End Try

    End Sub


    ''' <summary>
    ''' Saves and then leaves for ReturnURL only when SaveArticle returns True. On False the user
    ''' stays on the form to see the validator or error message.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click, cmdUpdate1.Click

        Try
            If SaveArticle() Then

                Dim url As String = ReturnURL
                ReturnURL = ""
                Response.Redirect(url, True)
            End If

        Catch exc As Exception    ' Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    ''' <summary>
    ''' Handles both mirrored tab menus. When the user leaves the article tab, the editor text is
    ''' first copied into ViewState. After the switch it is copied back, so the editors keep their
    ''' values whichever panel is visible. Example: the user is on tab 0, types text and clicks the
    ''' item with value 3. Content and Description capture the text, CurrentView becomes 3, the
    ''' versions are bound and previewed, and only panelVersions stays visible.
    ''' </summary>
    Private Sub mnEdit_MenuItemClick(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs) Handles mnEdit.MenuItemClick, Menu1.MenuItemClick

        If CurrentView = 0 Then
            Content = txtContent.Text
            Description = ctlSummary.Text
        End If
        If CurrentView = 1 Then
        End If

        ' The menu item Value must be an integer string, because Integer.Parse throws on anything
        ' else. This value also decides which panel the Select below shows.
        CurrentView = Integer.Parse(e.Item.Value)

        Select Case Integer.Parse(e.Item.Value)
            Case 3
                Dim objVersionController As New DNNArticleVersionController
                ' Binds all stored versions of the current article. When the list is not empty,
                ' the first entry returned is previewed at once through ShowOldVersion.
                Dim versions As List(Of DNNArticleVersionInfo) = objVersionController.GetDNNArticleVersions(ItemID)
                lstVersions.DataSource = versions
                lstVersions.DataBind()
                If versions.Count > 0 Then
                    ShowOldVersion(versions(0).ItemId)
                End If
                panelArticle.Visible = False
                panelPage.Visible = False
                panelRelated.Visible = False
                panelVersions.Visible = True


            Case 2
                panelArticle.Visible = False
                panelPage.Visible = False
                panelRelated.Visible = True
                panelVersions.Visible = False

            Case 1
                ' The pages control loads its content only while the ViewState flag ContentLoaded
                ' is False, so switching back to this tab does not reload it.
                If Not ContentLoaded Then
                    myPage.LoadContent()
                End If

                panelArticle.Visible = False
                panelPage.Visible = True
                panelRelated.Visible = False
                panelVersions.Visible = False
            Case Else

                panelArticle.Visible = True
                panelPage.Visible = False
                panelRelated.Visible = False
                panelVersions.Visible = False

        End Select
        ' Runs for every tab, so both editors are refilled from the ViewState copies on each
        ' switch.
        txtContent.Text = Content
        ctlSummary.Text = Description
        ' mnEdit and Menu1 show the same items in the same order. The index of the clicked item in
        ' one menu selects the same index in the other, so both menus highlight the same tab.
        Dim i As Integer = CType(sender, System.Web.UI.WebControls.Menu).Items.IndexOf(e.Item)
        If CType(sender, System.Web.UI.WebControls.Menu) Is mnEdit Then
            Menu1.Items(i).Selected = True
        Else
            mnEdit.Items(i).Selected = True
        End If

    End Sub

#End Region

#Region "Implement methods"

    ''' <summary>
    ''' When none of ItemId, moduleid or ctl is in the query string, the editor setup is skipped.
    ''' Users who cannot edit get the module hidden, and editors get the edit panel hidden.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

        If Request.QueryString("ItemId") Is Nothing And Request.QueryString("moduleid") Is Nothing And Request.QueryString("ctl") Is Nothing Then
            If Not IsEditable Then
                PubModule.HideMe(Me)
            Else
                EditPanel.Visible = False
            End If
            Return
        End If

        ' Both menus are localized from this control's resource file, so their item texts match.
        PubModule.LocalizationMenu(mnEdit, LocalResourceFile)
        PubModule.LocalizationMenu(Menu1, LocalResourceFile)
        ' Both the body editor and the summary editor open in rich mode.
        Me.txtContent.DefaultMode = "RICH"
        Me.ctlSummary.DefaultMode = "RICH"
        ' 日期控件的弹出显示日历
        cmdCalendar.NavigateUrl = DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(txtPublishDate)

        ' Each calendar link opens a popup calendar that writes the chosen date into its matching
        ' textbox.
        cmdCalendar2.NavigateUrl = DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(txtExpireDate)
        ' 获得articleid
        If Request.QueryString("ItemId") IsNot Nothing Then

            ' A non-numeric ItemId makes Integer.Parse throw. Without the parameter, ItemID keeps
            ' its inherited value, and a null value is treated as a new article throughout this
            ' class.
            ItemID = Integer.Parse(Request.QueryString("ItemId"))
        End If
        If Request.QueryString("moduleid") IsNot Nothing Then

            ' A moduleid parameter overrides the hosting module's ModuleId. Every later load and
            ' save uses MyModuleID.
            MyModuleID = Integer.Parse(Request.QueryString("moduleid"))
        Else

            MyModuleID = ModuleId
        End If

        ' 建立标签初始化的Javascript
        ats.AjaxUrl = TemplateSourceDirectory & "/GetTagData.ashx?moduleid=" & MyModuleID & "&portalid=" & PortalId.ToString & "&st=" & TagFilter
        ' The tag autocomplete uses TagFilter both in its data request and as splitTotal, so
        ' entered tags are split on the same separator that LoadTags uses to join them. Input
        ' length is capped at TagNumber, and InitJS is called only after all these properties are
        ' set.
        ats.PostKey = "value"
        ats.splitTotal = TagFilter
        ats.ModulePath = ModulePath
        ats.MaxInputLength = TagNumber
        ats.InitJS()

        ' The child controls get their parent reference and upload path here in Init, before
        ' Page_Load uses them.
        myPage.ParentModule = Me
        ctlURL.DefaultPath = DefaultUploadPath

    End Sub

    ''' <summary>
    ''' Load core data 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' Repeats the Init guard, because the Return in Page_Init does not stop this handler
            ' from running.
            If Request.QueryString("ItemId") Is Nothing And Request.QueryString("moduleid") Is Nothing And Request.QueryString("ctl") Is Nothing Then
                If Not IsEditable Then
                    PubModule.HideMe(Me)
                Else
                    EditPanel.Visible = False
                End If
                Return

            End If

            ' Exactly one tag input is shown: the checkbox list when UseTagCheckList is set,
            ' otherwise the autocomplete text box.
            tdTagCheckBox.Visible = UseTagCheckList
            tdTagTextBox.Visible = Not UseTagCheckList 'checked if  use Text style tag chose
            ' Permission is built for MyModuleID before the attachment row reads
            ' Permission.CanAddAttachement. SetVisible later reassigns trAttachment.Visible from
            ' AllowAttachment, so that later value is the one rendered.
            Permission = DNNArticlePermissionController.CreateDNNArticlePermission(MyModuleID)
            chkApproved.Enabled = CanApprove 'checked  if  set approved is allowed
            trAuthorID.Visible = CanApprove 'show change author
            chkFeatured.Enabled = CanSetFeatured ' checked if set  featured  is allows
            trAttachment.Visible = Permission.CanAddAttachement 'show attachment

            ' if   user can add attachement
            myFiles.ParentModule = Me

            ' Each child control gets its parent reference before myChangeAuthor.Refresh and
            ' SaveArticle use them.
            myExtraField.ParentModule = Me
            myChangeAuthor.ParentModule = Me
            myRelatedArticles.ParentModule = Me

            ' Only on the first request: the return address is recorded, and setMenuVisible may
            ' hide the module or redirect away when the user lacks add or edit rights.
            If Not Page.IsPostBack Then

                ' if return page url is null then set to current
                SetReturnURL()
                setMenuVisible()
            End If

            ' Runs on every request, after setMenuVisible. Menu items for disabled features are
            ' therefore blanked again even when setMenuVisible has just enabled them for an
            ' existing article.
            SetVisible()

            ' 第一次加载,加载 categories
            If Not Page.IsPostBack Then
                ' Navigation
                panelArticle.Visible = True
                ' The starting panel state matches CurrentView's default of 0, which is the
                ' article tab.
                panelPage.Visible = False
                panelRelated.Visible = False

                ' The localized text is placed inside single quotes in the confirm script. The
                ' dialog cancels the postback when the user declines.
                cmdDelete.Attributes.Add("onClick", "javascript:return confirm('" + Localization.GetString("DeleteItem") + "');")
                cmdDelete1.Attributes.Add("onClick", "javascript:return confirm('" + Localization.GetString("DeleteItem") + "');")

                ' load  all for tree category list
                PubEditor.BindCategory(tvCategory, MyModuleID, ItemID)

                ' who can   change author
                myChangeAuthor.Refresh()


                ' An existing article fills the form from storage. If no article matches
                ' MyModuleID and ItemID, the user is redirected to the default page.
                If Not Null.IsNull(ItemID) Then

                    ' edit an  existed article
                    Dim objDnnArticleController As New DNNArticleController
                    Dim objDnnArticle As DNNArticleInfo = objDnnArticleController.GetDNNArticle(MyModuleID, ItemID)
                    If Not objDnnArticle Is Nothing Then

                        txtTitle.Text = objDnnArticle.Title 'title
                        ctlSummary.Text = objDnnArticle.Description 'description
                        txtContent.Text = objDnnArticle.Content ' content
                        txtKeyWords.Text = objDnnArticle.Tags 'tags
                        txtSEOKeywords.Text = objDnnArticle.SEOTags 'seo tags
                        txtSEOTitle.Text = objDnnArticle.SEOTitle 'seo title
                        txtSEODescription.Text = objDnnArticle.SEODescription 'seo description
                        lbID.Text = objDnnArticle.ItemId.ToString 'article id
                        trArticleID.Visible = True

                        ' A ViewOrder of 0 or less leaves the box empty. SaveArticle parses the
                        ' box only when it is not empty, so the stored order is then left
                        ' unchanged.
                        If objDnnArticle.ViewOrder > 0 Then
                            txtViewOrder.Text = objDnnArticle.ViewOrder.ToString 'order
                        End If

                        ' The publish date falls back to the created date when no publish date is
                        ' stored. The time is written in 24-hour "HH:mm" form, for example 14:05,
                        ' and SaveArticle appends ":00" to it when parsing.
                        If Not Null.IsNull(objDnnArticle.PublishDate) Then
                            txtPublishDate.Text = objDnnArticle.PublishDate.ToShortDateString
                            txtPublishTime.Text = objDnnArticle.PublishDate.ToString("HH") & ":" & objDnnArticle.PublishDate.ToString("mm")
                        ElseIf Not Null.IsNull(objDnnArticle.CreatedDate) Then
                            txtPublishDate.Text = objDnnArticle.CreatedDate.ToShortDateString
                            txtPublishTime.Text = objDnnArticle.CreatedDate.ToString("HH") & ":" & objDnnArticle.CreatedDate.ToString("mm")
                        End If

                        If Not Null.IsNull(objDnnArticle.ExpireDate) Then
                            txtExpireDate.Text = objDnnArticle.ExpireDate.ToShortDateString
                            txtExpireTime.Text = objDnnArticle.ExpireDate.ToString("HH") & ":" & objDnnArticle.ExpireDate.ToString("mm")
                        End If
                        ' approvement
                        If CanApprove Then
                            ' Only approvers see the stored approval state. Other users see an
                            ' unchecked box that is also disabled, so a save by them stores the
                            ' article as unapproved and clears ApprovedDate.
                            chkApproved.Checked = objDnnArticle.IsApproved

                        Else
                            chkApproved.Checked = False

                        End If

                        chkFeatured.Checked = objDnnArticle.Featured ' featured

                        ' related url
                        ctlReleatedURL.Url = objDnnArticle.ReleatedURL
                        ctlURL.Url = objDnnArticle.URL


                        'view role
                        PubModule.InitRole(objDnnArticle.ViewRoles, chkViewRoles, PortalId, False)

                    Else
                        ' Passing True to Redirect ends the response, so none of the form setup
                        ' below runs for a missing article.
                        Response.Redirect(Common.Globals.NavigateURL(), True)
                    End If

                Else
                    ' creat an new article
                    trArticleID.Visible = False
                    ' set content to the default template

                    txtContent.Text = DefaultContentTemplate

                    ' A new article starts with approval set from AutoApprove and without the
                    ' first delete button, since nothing is stored yet.
                    chkApproved.Checked = AutoApprove ' set authoapprove

                    cmdDelete.Visible = False

                    If Not TemplateArticle Is Nothing Then
                        ' The template article is copied with Clone before its fields fill the
                        ' form.
                        Dim ta As DNNArticleInfo = TemplateArticle.Clone
                        ' set  the default  article
                        txtTitle.Text = ta.Title 'title
                        ctlSummary.Text = ta.Description 'description
                        txtContent.Text = ta.Content ' content
                        txtKeyWords.Text = ta.Tags 'tags
                        txtSEOKeywords.Text = ta.SEOTags 'seo tags
                        txtSEOTitle.Text = ta.SEOTitle
                        txtSEODescription.Text = ta.SEODescription

                        ctlReleatedURL.Url = ta.ReleatedURL
                        ctlURL.Url = ta.URL
                        PubModule.InitRole(ta.ViewRoles, chkViewRoles, PortalId, False)

                    Else
                        ' With no template, the view-role checkboxes are initialized from an empty
                        ' role string.
                        PubModule.InitRole("", chkViewRoles, PortalId, False)
                    End If


                    ' A new article defaults to the current date and time in the same "HH:mm" form
                    ' used for stored articles.
                    txtPublishDate.Text = Now.ToShortDateString
                    txtPublishTime.Text = Now.ToString("HH") & ":" & Now.ToString("mm")

                End If


                ' Tags load only on the first request, after ItemID is known. On postbacks the tag
                ' controls keep their own state.
                LoadTags()

                RelatedArticleLoaded = False

            End If

        Catch exc As Exception    ' Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    ''' <summary>
    ''' For a new article, users without CanAddContent are sent away. The module is hidden when
    ''' there is no return address, otherwise the user is redirected. The pages, related and
    ''' versions tabs (items 1, 3 and 2) stay disabled, because their handlers work on ItemID.
    ''' SaveArticle calls this again after the first save, so those tabs become enabled once ItemID
    ''' is set.
    ''' </summary>
    Private Sub setMenuVisible()

        If Null.IsNull(ItemID) Then

            If CanAddContent = False Then
                If ReturnURL = "" Then
                    PubModule.HideMe(Me)
                    Return
                Else
                    Dim url As String = ReturnURL
                    ReturnURL = ""
                    Response.Redirect(url, True)
                End If

            End If

            mnEdit.Items(1).Enabled = False
            Menu1.Items(1).Enabled = False
            mnEdit.Items(3).Enabled = False
            Menu1.Items(3).Enabled = False
            mnEdit.Items(2).Enabled = False
            Menu1.Items(2).Enabled = False

        Else
            ' For an existing article the same leave-or-hide rule uses CanEditContent. Otherwise
            ' all three extra tabs are enabled on both menus.
            If CanEditContent = False Then
                If ReturnURL = "" Then
                    PubModule.HideMe(Me)
                    Return
                Else
                    Dim url As String = ReturnURL
                    ReturnURL = ""
                    Response.Redirect(url, True)
                End If
            End If
            mnEdit.Items(1).Enabled = True
            Menu1.Items(1).Enabled = True
            mnEdit.Items(3).Enabled = True
            Menu1.Items(3).Enabled = True
            mnEdit.Items(2).Enabled = True
            Menu1.Items(2).Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Joins the tag names of article id with TagFilter, with no separator after the last one.
    ''' Example: tags "a", "b", "c" with TagFilter "," give "a,b,c". One tag gives "a", and no tags
    ''' give "". SaveArticle uses the result as the article's SEO keywords.
    ''' </summary>
    Private Function LoadTagsString(ByVal id As Integer) As String

        Dim objTagController As New TagController
        Dim TagsList As List(Of TagInfo) = objTagController.GetTags(MyModuleID)
        Dim articleTagsList As List(Of TagInfo) = objTagController.GetArticleTags(id)

        Dim StrTags As String = ""

        For i As Integer = 0 To articleTagsList.Count - 1
            Dim objTag As TagInfo = articleTagsList.Item(i)
            StrTags &= objTag.Tag
            If i < articleTagsList.Count - 1 Then
                StrTags &= TagFilter
            End If

        Next


        Return StrTags

    End Function

    ''' <summary>
    ''' Fills whichever tag input is active. In checklist mode every module tag is bound with its
    ''' name as text and its ItemID as value, and the article's tags are then selected by id. An
    ''' article tag whose id is not in the list is skipped. When the module has no tags, the list
    ''' and its heading are hidden. In text mode the article's tag names are joined with TagFilter,
    ''' as in LoadTagsString.
    ''' </summary>
    Private Sub LoadTags()

        Dim objTagController As New TagController
        Dim TagsList As List(Of TagInfo) = objTagController.GetTags(MyModuleID)
        Dim articleTagsList As List(Of TagInfo) = objTagController.GetArticleTags(ItemID)

        If UseTagCheckList Then
            ' 使用Check Box的类型,加载Tagslist 到Checkboxlist, 把文章的tag选中
            Dim articleTAGS As New ArrayList

            Dim allTags As New ArrayList

            chkTagsList.DataTextField = "Tag"
            chkTagsList.DataValueField = "ItemID"
            chkTagsList.DataSource = TagsList

            chkTagsList.DataBind()

            Dim objTag As TagInfo
            For Each objTag In articleTagsList

                If Not chkTagsList.Items.FindByValue(objTag.Itemid.ToString()) Is Nothing Then
                    chkTagsList.Items.FindByValue(objTag.Itemid.ToString()).Selected = True
                End If
            Next


            If TagsList.Count = 0 Then
                chkTagsList.Visible = False
                dshCategories.Visible = False
            End If

        Else
            ' A text input control with a Auto tag Inlude js. it need to load the string
            Dim StrTags As String = ""

            For i As Integer = 0 To articleTagsList.Count - 1
                Dim objTag As TagInfo = articleTagsList.Item(i)
                StrTags &= objTag.Tag
                If i < articleTagsList.Count - 1 Then
                    StrTags &= TagFilter
                End If

            Next

            ats.Text = StrTags

        End If


    End Sub

    ''' <summary>
    ''' To save a Article 
    ''' </summary>
    ''' <returns>Succed or not</returns>
    ''' <remarks>Article Info entity has been saved</remarks>
    Private Function SaveArticle() As Boolean

        ' Nothing is written unless every validator on the page passes. Otherwise the method
        ' returns False.
        If Page.IsValid Then

            ' Should Save Content Version

            Dim redirect As Boolean = False
            Dim approue As Boolean = False

            ' save module versions
            If Not Null.IsNull(ItemID) And AllowVersion Then

                Dim objVersionController As New DNNArticleVersionController
                Dim objVersion As ArticleObj = objVersionController.GetDNNArticleObj(ItemID)
                If Not objVersion Is Nothing Then
                    objVersionController.SaveANewVersion(objVersion, MaxVersionNumber)
                End If

            End If

            Dim objDnnArticleController As New DNNArticleController
            Dim objDnnArticle As DNNArticleInfo
            ' A new article gets a creation time and an empty ApprovedDate. An existing one is
            ' reloaded, so fields not set below keep their stored values.
            If Null.IsNull(ItemID) Then

                objDnnArticle = New DNNArticleInfo

                objDnnArticle.CreatedDate = Date.Now

                objDnnArticle.ApprovedDate = Null.NullDate

            Else
                objDnnArticle = objDnnArticleController.GetDNNArticle(MyModuleID, ItemID)
            End If


            ' The author comes from the change-author control on every save, for new and existing
            ' articles.
            objDnnArticle.CreatedByUser = myChangeAuthor.Author

            objDnnArticle.ModuleId = Me.MyModuleID ' MODULE
            objDnnArticle.ItemId = Me.ItemID ' ITEM
            objDnnArticle.UpdateDate = Date.Now ' LAST UPDATE TIME#
            objDnnArticle.Tags = txtKeyWords.Text ' Tags input

            ' CategoryID is cleared here, and categories are written separately by
            ' UpdateCategories after the article is stored.
            objDnnArticle.CategoryID = Null.NullInteger
            objDnnArticle.URL = ctlURL.Url
            objDnnArticle.ReleatedURL = ctlReleatedURL.Url

            ' The CStr check runs first, so an empty setting skips the CBool conversion. AndAlso
            ' stops there before CBool would fail on "".
            If CStr(ArticleSettings("TrackLinkClicks")) <> "" AndAlso CBool(ArticleSettings("TrackLinkClicks")) Then
                Dim objUrls As New UrlController
                objUrls.UpdateUrl(PortalId, ctlReleatedURL.Url, ctlReleatedURL.UrlType, True, True, MyModuleID, False)

            End If

            objDnnArticle.Title = txtTitle.Text ' TITLE

            Dim articlecontent As String
            Dim articleDescription As String

            ' On the article tab the editors are read directly. On any other tab, the ViewState
            ' copies taken when the user left tab 0 are used.
            If CurrentView = 0 Then
                articlecontent = txtContent.Text
                articleDescription = ctlSummary.Text
            Else
                articlecontent = Content
                articleDescription = Description
            End If

            ' Filter javascript
            If FilterJavascript Then
                ' With FilterJavascript on, both the summary and the body go through
                ' PubModule.Fliter before storage.
                objDnnArticle.Description = PubModule.Fliter(articleDescription)
                objDnnArticle.Content = PubModule.Fliter(articlecontent) ' CONTENT
            Else ' no filter js
                objDnnArticle.Description = articleDescription
                objDnnArticle.Content = articlecontent ' CONTENT
            End If

            ' ApprovedDate is set only when an unapproved article is checked, and approue then
            ' tells AddAction and SendEmail that this save approved it. An article that was
            ' already approved and stays checked keeps its original date. Unchecking always clears
            ' the date. Example: stored False and checked gives now with approue True. Stored True
            ' and checked changes nothing. Unchecked gives NullDate.
            If Not objDnnArticle.IsApproved And chkApproved.Checked Then
                ' new article or article has not been approved before
                objDnnArticle.ApprovedDate = Date.Now
                approue = True

            ElseIf Not chkApproved.Checked Then
                objDnnArticle.ApprovedDate = Common.Utilities.Null.NullDate
            End If

            objDnnArticle.IsApproved = chkApproved.Checked

            objDnnArticle.Featured = chkFeatured.Checked ' FEATURED?

            ' The SEO title and description are generated from their templates when auto-fill is
            ' on and either auto-update is on or the box is empty. The generated text is written
            ' back to the box. Example: with auto-fill on and auto-update off, an empty box is
            ' filled, while "My title" is kept. Tokens are processed against the article fields
            ' assigned above, using "dd/MM/yyyy" dates.
            Dim objTokenProcessor As New TokenProcessor
            ' set seotag
            If AutoFillSEOFields And (AutoUpdateSEOFields Or txtSEOTitle.Text = "") Then
                ' save seo info
                objDnnArticle.SEOTitle = objTokenProcessor.ProcessTokens(objDnnArticle, SEOTitleTemplate, TabId, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")
                txtSEOTitle.Text = objDnnArticle.SEOTitle

            Else ' if autofill is not in use,then use input seotitle
                objDnnArticle.SEOTitle = txtSEOTitle.Text
            End If

            ' set seo description
            If AutoFillSEOFields And (AutoUpdateSEOFields Or txtSEODescription.Text = "") Then
                objDnnArticle.SEODescription = objTokenProcessor.ProcessTokens(objDnnArticle, SEODescriptionTemplate, TabId, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")
                txtSEODescription.Text = objDnnArticle.SEODescription
            Else
                objDnnArticle.SEODescription = txtSEODescription.Text
            End If

            ' An empty box keeps the existing view order. Non-numeric text throws here, and the
            ' exception reaches the calling button handler.
            If Not txtViewOrder.Text = "" Then
                objDnnArticle.ViewOrder = Integer.Parse(txtViewOrder.Text)
            End If

            ' set publish date
            If Not (txtPublishDate.Text.Trim = "") Then
                ' The date and time are parsed together with the current UI culture, for example
                ' date + " 14:05" + ":00". When the date box is empty, the publish date becomes
                ' now. Parse errors here are not caught inside this method.
                If Not (txtPublishTime.Text.Trim = "") Then
                    objDnnArticle.PublishDate = Convert.ToDateTime(txtPublishDate.Text + " " + txtPublishTime.Text + ":00", System.Threading.Thread.CurrentThread.CurrentUICulture)
                Else
                    objDnnArticle.PublishDate = Convert.ToDateTime(txtPublishDate.Text, System.Threading.Thread.CurrentThread.CurrentUICulture)
                End If

            Else
                objDnnArticle.PublishDate = Date.Now
            End If

            ' Extra field values and view roles are read from their controls. The portal
            ' administrator role name is passed along with the checked roles.
            objDnnArticle.ExtraFields = myExtraField.ExtraValue

            objDnnArticle.ViewRoles = PubModule.GetRoleFromControl(chkViewRoles, PortalSettings.AdministratorRoleName.ToString)

            ' The expiry is reset first, so an empty box removes any stored expiry. When parsing
            ' fails, a red module message is shown and False is returned before the article is
            ' written. The version snapshot above has already been stored by then.
            objDnnArticle.ExpireDate = Common.Utilities.Null.NullDate

            ' set  expire  date
            If Not (txtExpireDate.Text.Trim = "") Then
                Try
                    If Not (txtExpireTime.Text.Trim = "") Then
                        objDnnArticle.ExpireDate = Convert.ToDateTime(txtExpireDate.Text + " " + txtExpireTime.Text + ":00", System.Threading.Thread.CurrentThread.CurrentUICulture)
                    Else
                        objDnnArticle.ExpireDate = Convert.ToDateTime(txtExpireDate.Text, System.Threading.Thread.CurrentThread.CurrentUICulture)
                    End If
                Catch exc As Exception
                    DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me, exc.Message, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
                    Return False
                End Try

            End If

            ' record related article id
            If Not Null.IsNull(RelatedEntryID) Then
                ' RelatedEntryID is copied only when it holds a value, so an existing link is not
                ' overwritten with null.
                objDnnArticle.RelatedEntryID = RelatedEntryID
            End If

            ' A new article gets its id from AddDNNArticle. The id is stored in ItemID, so the
            ' steps below and later postbacks treat the article as existing. The article is then
            ' reloaded by id, and the attachment control is refreshed.
            If Null.IsNull(ItemID) Then
                '  add a new Article
                objDnnArticle.ItemId = objDnnArticleController.AddDNNArticle(objDnnArticle)
                ItemID = objDnnArticle.ItemId
                objDnnArticle = objDnnArticleController.GetDNNArticleByItemID(ItemID)
                redirect = True
                myFiles.Refresh(True)
            Else

                ' Update an existed article
                objDnnArticleController.UpdateDNNArticle(objDnnArticle)
            End If

            ' AddAction gets whether this save approved the article and whether it was newly
            ' added.
            AddAction(objDnnArticle, approue, redirect)

            ' The tab menu is evaluated again now that a new article has an ItemID.
            setMenuVisible()

            ' Tags are written after the article has an id. SEO keywords are then computed from
            ' those saved tags, or taken from the box, and the article is written again to store
            ' them.
            UpdateTags(chkTagsList, ats) ' use tag updated method


            If AutoFillSEOFields And (AutoUpdateSEOFields Or txtSEOKeywords.Text = "") Then
                objDnnArticle.SEOTags = LoadTagsString(objDnnArticle.ItemId)
                objDnnArticleController.UpdateDNNArticle(objDnnArticle)
                txtSEOKeywords.Text = objDnnArticle.SEOTags
            Else
                objDnnArticle.SEOTags = txtSEOKeywords.Text
                objDnnArticleController.UpdateDNNArticle(objDnnArticle)
            End If

            ' update categories
            UpdateCategories(objDnnArticle, tvCategory)

            ' Notification runs last, after tags and categories are stored, with the same
            ' new-article and approval flags.
            SendEmail(objDnnArticle, redirect, approue)
            Return True
        End If
        Return False

    End Function


    ''' <summary>
    ''' If show  the control  for  edit
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetVisible()

        ' Each optional form row follows its feature setting. The shared image/URL row shows when
        ' either of its two parts is allowed.
        trAttachment.Visible = AllowAttachment
        trExtraField.Visible = AllowExtraField
        trImage.Visible = AllowImage
        trURL.Visible = AllowRelatedURL
        trSecurity.Visible = AllowSetPermission
        trSEO.Visible = AllowSEO

        trImageAndURL.Visible = AllowImage Or AllowRelatedURL

        ' A disabled feature gets its tab blanked and disabled on both menus. Item 2 is related
        ' articles, 1 is pages and 3 is versions.
        If Not AllowRelatedArticle Then
            mnEdit.Items(2).Text = ""
            mnEdit.Items(2).Enabled = False
            Menu1.Items(2).Text = ""
            Menu1.Items(2).Enabled = False

        End If
        If Not AllowPage Then
            mnEdit.Items(1).Text = ""
            mnEdit.Items(1).Enabled = False
            Menu1.Items(1).Text = ""
            Menu1.Items(1).Enabled = False
        End If
        If Not AllowVersion Then
            mnEdit.Items(3).Text = ""
            mnEdit.Items(3).Enabled = False
            Menu1.Items(3).Text = ""
            Menu1.Items(3).Enabled = False
        End If


        ' The extra field row is hidden when the module defines no extra fields, even when
        ' AllowExtraField is set.
        Dim objExtraController As New ExtraFieldController
        Dim extras As List(Of ExtraFieldInfo) = objExtraController.GetByModules(MyModuleID)

        If extras.Count = 0 Then
            trExtraField.Visible = False
        End If

        ' The multi-language buttons appear only for a saved article, because their handler passes
        ' ItemID.
        cmdMultiLanguage.Visible = EnableMultiLanguage And Not Null.IsNull(ItemID)
        cmdMultiLanguage1.Visible = EnableMultiLanguage And Not Null.IsNull(ItemID)

    End Sub

#Region "arguments"

    ''' <summary>
    ''' ViewState flag that is False until set. The pages tab calls myPage.LoadContent only while it
    ''' is False.
    ''' </summary>
    Private Property ContentLoaded() As Boolean
        Get
            If ViewState("ContentLoaded") Is Nothing Then
                Return False
            Else
                Return CType(ViewState("ContentLoaded"), Boolean)
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ContentLoaded") = Value
        End Set
    End Property
    ''' <summary>
    ''' Page index kept in ViewState. It is Null.NullInteger until assigned.
    ''' </summary>
    Private Property CurrentPage() As Integer
        Get
            If ViewState("CurrentPage") Is Nothing Then
                Return Null.NullInteger
            Else
                Return CType(ViewState("CurrentPage"), Integer)
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("CurrentPage") = Value
        End Set
    End Property

    ''' <summary>
    ''' ViewState flag that Page_Load resets to False on the first request. It reads as False until
    ''' set.
    ''' </summary>
    Private Property RelatedArticleLoaded() As Boolean
        Get
            If ViewState("RelatedArticleLoaded") Is Nothing Then
                Return False
            Else
                Return CType(ViewState("RelatedArticleLoaded"), Boolean)
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("RelatedArticleLoaded") = Value
        End Set
    End Property

#End Region

#End Region

#Region "Version"
    ''' <summary>
    ''' Process version command for first data list
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lstVersions_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstVersions.ItemCommand
        ' The version is looked up and its stored content rebuilt before the command is examined,
        ' so this happens for delete as well.
        Dim versionid As Integer = CType(e.CommandArgument, Integer)

        Dim objVersionController As New DNNArticleVersionController
        Dim version As DNNArticleVersionInfo = objVersionController.GetDNNArticleVersion(versionid)
        Dim articleObj As ArticleObj = objVersionController.GetObjFromString(version.ArticleContent)

        Select Case e.CommandName
            ' The current stored state is kept as a new version before rolling back, so the
            ' rollback itself can be undone. The user is then sent to ReturnURL.
            Case "rollback"
                ' save a duplicate version before rollbacking
                Dim current As ArticleObj = objVersionController.GetDNNArticleObj(ItemID)
                If Not current Is Nothing Then
                    objVersionController.SaveANewVersion(current, MaxVersionNumber)
                End If
                'end duplicated saving

                objVersionController.RollbackToOldVersion(articleObj)
                Dim url As String = ReturnURL
                ReturnURL = ""
                Response.Redirect(url, True)
            Case "delete"
                ' After deleting, the list is rebound so the removed version disappears from it.
                objVersionController.DeleteDNNArticleVersion(ItemID, versionid)
                lstVersions.DataSource = objVersionController.GetDNNArticleVersions(ItemID)
                lstVersions.DataBind()
            Case "view"
                ShowOldVersion(versionid)

        End Select
    End Sub

    ''' <summary>
    ''' Shows the preview area with the version number, title, summary, body and pages of one stored
    ''' version. The summary and body are HTML-decoded before being placed in labels, so stored
    ''' encoded markup renders as HTML.
    ''' </summary>
    Private Sub ShowOldVersion(ByVal versionid As Integer)
        tbPreview.Visible = True

        Dim objVersionController As New DNNArticleVersionController
        Dim version As DNNArticleVersionInfo = objVersionController.GetDNNArticleVersion(versionid)
        Dim articleObj As ArticleObj = objVersionController.GetObjFromString(version.ArticleContent)

        lbVersion.Text = version.VersionNumber.ToString
        lbTitle.Text = articleObj.Article.Title
        lbDescription.Text = Server.HtmlDecode(articleObj.Article.Description)
        lbContent.Text = Server.HtmlDecode(articleObj.Article.Content)

        lstPages.DataSource = articleObj.ArticlePages
        lstPages.DataBind()

    End Sub

    ''' <summary>
    ''' Adds localized confirm dialogs to the delete and rollback links of each bound row. Declining
    ''' a dialog cancels the postback, so lstVersions_ItemCommand never runs.
    ''' </summary>
    Private Sub lstVersions_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles lstVersions.ItemDataBound
        Dim c As LinkButton = CType(e.Item.FindControl("cDelete"), LinkButton)
        c.Attributes.Add("onClick", "javascript:return confirm('" + Localization.GetString("DeleteVersion", LocalResourceFile) + "');")
        c = CType(e.Item.FindControl("cRollBack"), LinkButton)
        c.Attributes.Add("onClick", "javascript:return confirm('" + Localization.GetString("RollBackVersion", LocalResourceFile) + "');")

    End Sub

#End Region

#Region "Multilanguage"

    Private Sub cmdMultiLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMultiLanguage.Click, cmdMultiLanguage1.Click
        Try
            ' Opens EditorMultiLanguageTab with the current article id passed as the articleid
            ' parameter.
            Response.Redirect(Common.Globals.NavigateURL(EditorMultiLanguageTab, "", "articleid=" & ItemID.ToString), True)

        Catch exc As Exception    ' Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

    End Sub


#End Region


End Class
