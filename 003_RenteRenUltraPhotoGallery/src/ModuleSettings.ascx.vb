' Implements a module settings screen for a DotNetNuke portal module: on the first request it
' copies stored module values and portal-wide host settings into the form, and on Update it
' validates the form and writes everything back. Two groups of radio buttons drive the rest of the
' page: the run-mode group shows one settings panel per mode, and the presentation-category group
' rebinds the list of presentations, which in turn fills the gallery width and height. Watermark
' upload and removal and the album resort take effect at once on their own postbacks, apart from
' the Update button. Page_Load must bind the presentation list before LoadPresentationSettings
' reads its selection, and Update ends by clearing a permission cache entry and redirecting back
' to the module page.
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports RenteRen.UltraPhotoGallery.PresentationLibrary
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

''' <summary>
''' Settings form for one module instance; values are read and written through the base class
''' indexer (Me(key)) and through HostSettingsController for values shared by the whole portal.
''' </summary>
Public MustInherit Class ModuleSettings
    Inherits UPGControlBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Header user control; it gets its ID and the module configuration in Page_Init, before any
    ''' load event runs.
    ''' </summary>
    Protected ctlHeader As Header

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' The header has to carry this module's configuration before it loads, so it is set here
        ' in Init rather than in Page_Load.
        ctlHeader.ID = "Header"
        ctlHeader.ModuleConfiguration = ModuleConfiguration
    End Sub

#End Region

    Protected pnlCommunity As System.Web.UI.WebControls.Panel
    Protected pnlNoWatermark As System.Web.UI.WebControls.Panel
    Protected pnlHasWatermark As System.Web.UI.WebControls.Panel
    Protected chkAutoSync As System.Web.UI.WebControls.CheckBox
    Protected cboAutoSync As System.Web.UI.WebControls.DropDownList
    Protected txtRootFolder As System.Web.UI.WebControls.TextBox
    Protected lstProfileProviders As System.Web.UI.WebControls.RadioButtonList
    Protected txtProfileModuleId As System.Web.UI.WebControls.TextBox
    Protected txtPrice As System.Web.UI.WebControls.TextBox
    Protected lblLocked As System.Web.UI.WebControls.Label
    Protected WithEvents rdoCommunity As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoFullFeaturedFlash As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoSimpleFlash As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoHtml As System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' Lists the presentations of the chosen category; its selected value is the presentation
    ''' ItemId that Update saves.
    ''' </summary>
    Protected WithEvents rdoPresentations As System.Web.UI.WebControls.RadioButtonList
    ''' <summary>
    ''' Lists Html presentations only; its selection is stored as "FallbackChoice".
    ''' </summary>
    Protected WithEvents rdoHtmlPresentations As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents btnAmazonS3 As System.Web.UI.WebControls.Button
    Protected WithEvents btnUploadWatermark As System.Web.UI.WebControls.Button
    Protected WithEvents chkPopupVisibility As System.Web.UI.WebControls.CheckBox
    Protected WithEvents tblGeneralSettings As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents cboModuleUserQuota As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboModuleGalleryQuota As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkShowCopyright As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboPaymentProcessers As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtProcesserId As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtOrderNotification As System.Web.UI.WebControls.TextBox
    Protected WithEvents cboCurrency As System.Web.UI.WebControls.DropDownList
    Protected WithEvents dshAdvancedOptions As DotNetNuke.UI.UserControls.SectionHeadControl
    Protected WithEvents tblAdvancedOptions As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents chkSellSinglePhoto As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtAlbumLogoWidth As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAlbumLogoHeight As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkViewPermission As System.Web.UI.WebControls.CheckBox
    Protected WithEvents RangeValidator19 As System.Web.UI.WebControls.RangeValidator
    Protected WithEvents RangeValidator20 As System.Web.UI.WebControls.RangeValidator
    Protected WithEvents txtGalleryWidth As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkUseOriginalFile As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkLinkOriginalFile As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowLicenseScreen As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboFirstSortingField As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboSecondSortingField As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboThirdSortingField As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboOrder As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnResortAll As System.Web.UI.WebControls.Button
    Protected WithEvents lstDirectories As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtThumbnailWidth As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtThumbnailHeight As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtRefreshInterval As System.Web.UI.WebControls.TextBox
    Protected WithEvents dboPresentation As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtGalleryHeight As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhotoCount As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkShowLinkedDownload As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkOrder As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
    Protected WithEvents lblWatermark As System.Web.UI.WebControls.Label
    Protected WithEvents cmdRemoveWatermark As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cboWatermarkPosition As System.Web.UI.WebControls.DropDownList
    Protected WithEvents fileWatermark As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents rdoNormal As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoPersonalGallery As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoProfileIntegration As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtUserKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents RolePicker1 As ucRolePicker
    Protected WithEvents RolePicker2 As ucRolePicker
    Protected WithEvents RolePicker3 As ucRolePicker
    Protected WithEvents chkEncryptUserID As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboDataSource As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Only one of these mode panels, plus pnlCommunity, is visible at a time, as set by
    ''' rdoNormal_CheckedChanged.
    ''' </summary>
    Protected WithEvents pnlNormalSettings As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlPersonalGallerySettings As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlProfileSettings As System.Web.UI.WebControls.Panel
    Protected WithEvents chkFixedThumbnailSize As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboMaxAlbums As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPicnikAPIKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtGoogleMapsAPIKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkUVGIntegration As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkActiveSocialIntegration As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtActiveSocialAPIKey As System.Web.UI.WebControls.TextBox
    Protected lblRssFeed As System.Web.UI.WebControls.Label
    Protected lblEmbedCode As System.Web.UI.WebControls.Label
    Protected lblQuotaApplyTo As System.Web.UI.WebControls.Label
    Protected ucQuotaExclude As ucRolePicker
    Protected chkSetPermissionByUser As System.Web.UI.WebControls.CheckBox
    Protected lnkSeeDifference As System.Web.UI.WebControls.HyperLink
    Protected chkSupportImages As System.Web.UI.WebControls.CheckBox
    Protected chkSupportVideos As System.Web.UI.WebControls.CheckBox
    Protected chkSupportAudios As System.Web.UI.WebControls.CheckBox
    Protected chkSupportFlashs As System.Web.UI.WebControls.CheckBox
    Protected cboDefaultUpload As System.Web.UI.WebControls.DropDownList

#Region " Private Members "

    ''' <summary>
    ''' Fills the data-source list with the other instances of this module type, showing each title
    ''' with its ModuleID as the value.
    ''' </summary>
    Private Sub BindDataSource()
        ' Returns at once when the list already has items, because both Page_Load and the mode
        ' handler call this and a second fill would duplicate every entry.
        If cboDataSource.Items.Count > 0 Then
            Exit Sub
        End If

        Dim moduleList As ArrayList = Me.GetModuleInstances("RenteRen - UltraPhotoGallery")
        For i As Integer = 0 To moduleList.Count - 1
            Dim objModule As DotNetNuke.Entities.Modules.ModuleInfo = DirectCast(moduleList(i), DotNetNuke.Entities.Modules.ModuleInfo)
            ' Deleted modules and this module itself are skipped, so a module can never pick
            ' itself as its data source.
            If objModule.IsDeleted = True Or objModule.ModuleID = ModuleId Then
                Continue For
            End If

            cboDataSource.Items.Add(New System.Web.UI.WebControls.ListItem(objModule.ModuleTitle, CStr(objModule.ModuleID)))
        Next
    End Sub

    ''' <summary>
    ''' Copies the selected presentation's default width and height into the size boxes; nothing
    ''' happens when no presentation is selected or the parsed ID is zero or negative.
    ''' </summary>
    Private Sub LoadPresentationSettings()
        Dim presentationId As Integer = Utility.SafeParse(rdoPresentations.SelectedValue)
        If presentationId <= 0 Then
            Exit Sub
        End If

        Dim presentation As PresentationInfo = PresentationController.Get(presentationId)
        ' When the selection is still the saved preferred presentation, the stored custom size
        ' stays in the boxes; only switching to another presentation replaces it with that
        ' presentation's defaults.
        If presentationId <> GlbPreferedPresentation.ItemId Then
            txtGalleryWidth.Text = presentation.DefaultWidth.ToString()
            txtGalleryHeight.Text = presentation.DefaultHeight.ToString()
        End If

    End Sub

    ''' <summary>
    ''' Shows the upload panel when no watermark is set (empty name) and otherwise the panel with
    ''' the file name and the remove link; exactly one of the two panels is visible afterwards.
    ''' </summary>
    Private Sub BindWatermark(ByVal watermarkImage As String)
        Select Case watermarkImage
            Case ""
                pnlNoWatermark.Visible = True
                pnlHasWatermark.Visible = False

                lblWatermark.Text = ""
                cmdRemoveWatermark.Visible = False

            Case Else
                pnlHasWatermark.Visible = True
                pnlNoWatermark.Visible = False

                lblWatermark.Text = watermarkImage
                cmdRemoveWatermark.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Builds HTML that another site can paste to show this gallery, by rendering the preferred
    ''' presentation's control offscreen and keeping only its last script block.
    ''' </summary>
    Private Overloads Function GetEmbedCode() As String
        Try
            ' The control is loaded from the presentation's DisplayCtl path plus ".ascx" and must
            ' derive from FlashGalleryBase; ManuallyPageLoad is called because a control created
            ' this way is not run through the page's normal load for this render.
            Dim ctlPath As String = PreferedPresentation(UserId).DisplayCtl
            Dim objGallery As FlashGalleryBase = DirectCast(LoadControl(ctlPath & ".ascx"), FlashGalleryBase)
            objGallery.ID = ctlPath
            objGallery.ModuleConfiguration = Me.ModuleConfiguration
            objGallery.ManuallyPageLoad()

            Dim sb As New Text.StringBuilder
            Dim sw As IO.StringWriter = New IO.StringWriter(sb)
            Dim hw As System.Web.UI.HtmlTextWriter = New System.Web.UI.HtmlTextWriter(sw)
            ' Renders into an in-memory writer so the markup can be cut apart as a string instead
            ' of being sent to the response.
            objGallery.RenderControl(hw)

            Dim result As String = sw.ToString()
            ' Keeps the text from the last "<script" up to, but not including, the last
            ' "</script>". For "…<script>a()</script>" this leaves "<script>a()"; if either tag is
            ' missing, LastIndexOf gives -1, Substring throws, and the Catch returns "".
            result = result.Substring(result.LastIndexOf("<script"))
            result = result.Substring(0, result.LastIndexOf("</script>"))
            ' Line breaks are removed, the portal home directory and module path are prefixed with
            ' the domain so that links work from a foreign page, and double quotes become single
            ' quotes.
            result = result.Replace(vbCrLf, "").Replace(PortalSettings.HomeDirectory, GetDomain() & PortalSettings.HomeDirectory).Replace(ModulePath, GetDomain() & ModulePath).Replace("""", "'")

            Dim strResult As String
            ' Adds a container div named with the ModuleId and an absolute swfobject.js include,
            ' then restores the closing script tag cut off above; HtmlEncode makes the label show
            ' the code as text instead of running it.
            strResult = "<div id='UMGContainer" & ModuleId.ToString() & "'></div><script type='text/javascript' src='" & GetDomain() & ModulePath & "Scripts/swfobject.js'></script>" & result & "</script>"
            Return Server.HtmlEncode(strResult)
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Everything below runs on the first request only; on postbacks the controls keep
            ' their posted and view-state values, so Update saves what the user edited.
            If Page.IsPostBack = False Then
                Dim rb As System.Web.UI.WebControls.RadioButton
                ' Each mode also loads the settings that only its own panel shows: authorized
                ' roles for personal and community modes, the album limit for community, and the
                ' user key and data source for profile integration.
                If GalleryMode = RunMode.Normal Then
                    rb = rdoNormal
                ElseIf GalleryMode = RunMode.PersonalGallery Then
                    rb = rdoPersonalGallery
                    RolePicker2.Roles = Me(UPGSettingKey_String.AuthorizedRoles)
                    chkEncryptUserID.Checked = Me(UPGSettingKey_Boolean.EncryptUserID)
                ElseIf GalleryMode = RunMode.Community Then
                    rb = rdoCommunity
                    RolePicker3.Roles = Me(UPGSettingKey_String.AuthorizedRoles)
                    MakeSelection(cboMaxAlbums, Me(UPGSettingKey_Int.MaxAlbums).ToString())
                Else
                    rb = rdoProfileIntegration

                    BindDataSource()

                    txtUserKey.Text = Me(UPGSettingKey_String.UserKey)
                    Dim intDataSource As Integer = Me(UPGSettingKey_Int.DataSource)
                    If intDataSource > 0 Then
                        MakeSelection(cboDataSource, CStr(intDataSource))
                    End If
                End If
                ' The mode handler is called directly with the chosen button as sender, because it
                ' casts the sender to RadioButton to mark it active and sets the panel visibility.
                rb.Checked = True
                rdoNormal_CheckedChanged(rb, Nothing)

                ' Any category other than "Html" or "SimpleFlash" falls back to the full-featured
                ' Flash button.
                If GlbPreferedPresentation.Category = "Html" Then
                    rdoHtml.Checked = True
                ElseIf GlbPreferedPresentation.Category = "SimpleFlash" Then
                    rdoSimpleFlash.Checked = True
                Else
                    rdoFullFeaturedFlash.Checked = True
                End If
                ' The category handler ignores its sender; it is called here to bind
                ' rdoPresentations, which LoadPresentationSettings and the saved choice depend on
                ' later.
                rdoFullFeaturedFlash_CheckedChanged(Nothing, Nothing)

                LoadHtmlPresentations()

                ' Profile provider and profile module ID are portal-wide host settings, not module
                ' settings; an unknown provider value leaves the list with no selection.
                Dim profileProvider As String = HostSettingsController.GetHostSettings(PortalId, "ProfileProvider")
                Dim item As System.Web.UI.WebControls.ListItem = lstProfileProviders.Items.FindByValue(profileProvider)
                If item Is Nothing = False Then
                    item.Selected = True
                End If

                txtProfileModuleId.Text = HostSettingsController.GetHostSettings(PortalId, "ProfileModuleId")

                ' Filled before LoadPresentationSettings runs further down, which may replace
                ' these values with the presentation defaults.
                txtGalleryWidth.Text = GalleryWidth.ToString()
                txtGalleryHeight.Text = GalleryHeight.ToString()

                chkViewPermission.Checked = Me(UPGSettingKey_Boolean.ViewPermission)
                ' The confirm prompt only appears when the box is being checked; returning false
                ' from confirm cancels the click, so the box stays unchecked.
                chkViewPermission.Attributes.Add("onClick", "javascript:if(!this.checked)return;return confirm('" & Localization.GetString("EnableViewPermission.Help", LocalResourceFile) & "');")

                chkShowCopyright.Checked = Me(UPGSettingKey_Boolean.ShowCopyright)
                chkLinkOriginalFile.Checked = Me(UPGSettingKey_Boolean.LinkOriginalFile)
                chkFixedThumbnailSize.Checked = Me(UPGSettingKey_Boolean.FixedThumbnailSize)
                RolePicker1.Roles = Me(UPGSettingKey_String.GalleryManagers)
                chkEncryptUserID.Checked = Me(UPGSettingKey_Boolean.EncryptUserID)

                MakeSelection(cboFirstSortingField, Me(UPGSettingKey_String.FirstSortingField))
                MakeSelection(cboSecondSortingField, Me(UPGSettingKey_String.SecondSortingField))
                ' The third sorting list is optional: when the field is Nothing it is not filled,
                ' localized or saved, here and in Update and Resort.
                If cboThirdSortingField Is Nothing = False Then
                    MakeSelection(cboThirdSortingField, Me(UPGSettingKey_String.ThirdSortingField))
                End If
                MakeSelection(cboOrder, Me(UPGSettingKey_String.SortOrder))
                ' Resorting is offered only when the user can edit the module, and it asks for
                ' confirmation because it reorders every album at once.
                btnResortAll.Visible = IsEditable
                btnResortAll.Attributes.Add("onClick", "javascript:return confirm('" & Localization.GetString("ResortAll.Help", LocalResourceFile) & "');")

                ' The stored path uses backslashes; it is shown with forward slashes, and Update
                ' converts it back.
                txtRootFolder.Text = ServerPath.Replace("\", "/")

                chkSupportImages.Checked = Me(UPGSettingKey_Boolean.SupportImages)
                chkSupportVideos.Checked = Me(UPGSettingKey_Boolean.SupportVideos)
                chkSupportAudios.Checked = Me(UPGSettingKey_Boolean.SupportAudios)
                chkSupportFlashs.Checked = Me(UPGSettingKey_Boolean.SupportFlashs)

                MakeSelection(cboModuleUserQuota, Me(UPGSettingKey_Int.UserQuota).ToString())
                Dim strQuotaExclude As String = Me(UPGSettingKey_String.QuotaExclude)
                ' An empty exclusion list is shown as an encoded "<NotSet>" so the angle brackets
                ' display as text.
                If strQuotaExclude = "" Then
                    lblQuotaApplyTo.Text = Server.HtmlEncode("<" & Localize("NotSet") & ">")
                Else
                    lblQuotaApplyTo.Text = strQuotaExclude
                End If
                ucQuotaExclude.Roles = strQuotaExclude

                ' Only superusers may change the license-screen option; Update saves it only for
                ' them too.
                If UserInfo.IsSuperUser Then
                    chkShowLicenseScreen.Checked = Me(UPGSettingKey_Boolean.ShowLicenseScreen)
                Else
                    chkShowLicenseScreen.Enabled = False
                End If

                chkShowLinkedDownload.Checked = Me(UPGSettingKey_Boolean.ShowLinkedDownload)
                txtAlbumLogoWidth.Text = Me(UPGSettingKey_Int.AlbumLogoWidth).ToString()
                txtAlbumLogoHeight.Text = Me(UPGSettingKey_Int.AlbumLogoHeight).ToString()

                ' An interval of zero or less means auto sync is off; Update stores 0 when the box
                ' is unchecked, so the two sides agree.
                Dim intInterval As Integer = Me(UPGSettingKey_Int.AutoSyncInterval)
                If intInterval > 0 Then
                    chkAutoSync.Checked = True
                    MakeSelection(cboAutoSync, intInterval.ToString())
                Else
                    chkAutoSync.Checked = False
                End If

                BindWatermark(Me(UPGSettingKey_String.WatermarkImage))

                MakeSelection(cboWatermarkPosition, Me(UPGSettingKey_String.WatermarkPosition))

                ' Superusers and members of the portal administrator role see the payment and API
                ' key fields; everyone else gets the advanced section hidden and the profile
                ' provider and fixed thumbnail options disabled.
                If UserInfo.IsSuperUser = True Or Utility.IsInRole(UserInfo.UserID, PortalSettings.AdministratorRoleName, PortalId) Then
                    chkSellSinglePhoto.Checked = Me(UPGSettingKey_Boolean.SellSinglePhoto)
                    txtPrice.Text = Me(UPGSettingKey_String.Price)

                    txtProcesserId.Text = HostSettingsController.GetHostSettings(PortalId, "ProcesserId")
                    MakeSelection(cboCurrency, HostSettingsController.GetHostSettings(PortalId, "Currency"))
                    txtOrderNotification.Text = HostSettingsController.GetHostSettings(PortalId, "OrderNotification")
                    txtPicnikAPIKey.Text = HostSettingsController.GetHostSettings(PortalId, "PicnikAPIKey")
                    txtGoogleMapsAPIKey.Text = HostSettingsController.GetHostSettings(PortalId, "GoogleMapsAPIKey")
                Else
                    lstProfileProviders.Enabled = False
                    dshAdvancedOptions.Visible = False
                    tblAdvancedOptions.Visible = False

                    chkFixedThumbnailSize.Enabled = False
                End If

                chkUVGIntegration.Checked = Me(UPGSettingKey_Boolean.UVGIntegration)

                chkActiveSocialIntegration.Checked = Me(UPGSettingKey_Boolean.ActiveSocialIntegration)
                txtActiveSocialAPIKey.Text = Me(UPGSettingKey_String.ActiveSocialAPIKey)

                ' The RSS feed link is encoded so the label shows copyable HTML; the URL carries
                ' the portal, tab and module IDs.
                lblRssFeed.Text = Server.HtmlEncode("<a href='" & GetDomain() & ResolveUrl("Feed.aspx?PortalId=" & PortalId.ToString() & "&TabId=" & TabId.ToString() & "&ModuleId=" & ModuleId.ToString()) & "'><image src='" & GetDomain() & ResolveUrl("images/action_rss.gif") & "' border='0' alt='subscribe'></a>")
                lblEmbedCode.Text = GetEmbedCode()

                chkSetPermissionByUser.Checked = Me(UPGSettingKey_Boolean.SetPermissionByUser)

                ' The default upload choice is read with a plain string key rather than a typed
                ' setting key.
                MakeSelection(cboDefaultUpload, Me("DefaultUpload"))

                If lblEmbedCode.Text = "" Then
                    lblEmbedCode.Text = Localize("FlashPresentationOnly")
                End If

                ' Localization runs after MakeSelection, so it works on lists whose selection has
                ' already been restored.
                LocalizeDropDownList(cboFirstSortingField)
                LocalizeDropDownList(cboSecondSortingField)
                If cboThirdSortingField Is Nothing = False Then
                    LocalizeDropDownList(cboThirdSortingField)
                End If
                LocalizeDropDownList(cboOrder)
                LocalizeDropDownList(cboWatermarkPosition)
                LocalizeDropDownList(cboAutoSync)
                LocalizeDropDownList(cboMaxAlbums)
                LocalizeDropDownList(cboModuleUserQuota)
                LocalizeDropDownList(cboDefaultUpload)

                ' Must come after the category handler has bound rdoPresentations; otherwise the
                ' selected value is empty and nothing is loaded.
                Me.LoadPresentationSettings()

                Dim result As String = ""
                ' The "see difference" link uses a locale-specific page such as
                ' "Presentation.<locale>.html" when it exists, falls back to "Presentation.html",
                ' and is empty when neither file exists.
                Dim strPresentationFile As String = ResolveUrl(ModulePath & "Presentation")
                Dim strPresentationPath As String = Server.MapPath(ModulePath & "Presentation")
                If File.Exists(Server.MapPath(strPresentationFile & "." & Locale & ".html")) Then
                    result = strPresentationFile & "." & Locale & ".html"
                ElseIf File.Exists(strPresentationPath & ".html") Then
                    result = strPresentationFile & ".html"
                End If
                lnkSeeDifference.NavigateUrl = result

                ' A module marked "Locked" keeps its run mode and presentation: those choices are
                ' disabled and the locked notice is shown.
                If Me("Locked") = "True" Then
                    rdoNormal.Enabled = False
                    rdoPersonalGallery.Enabled = False
                    rdoProfileIntegration.Enabled = False
                    rdoCommunity.Enabled = False
                    rdoFullFeaturedFlash.Enabled = False
                    rdoSimpleFlash.Enabled = False
                    rdoHtml.Enabled = False
                    rdoPresentations.Enabled = False
                    lblLocked.Visible = True
                End If
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Redirects back to the module page without saving; the True argument ends the response.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs first, and any failed check exits before the redirect so the form stays open
    ''' with the error shown.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If Page.IsValid = False Then
            Exit Sub
        End If

        ' UVG integration can only be enabled when the host setting "PassedPermissionCheck" is
        ' exactly "True"; a missing key counts as "False".
        If chkUVGIntegration.Checked Then
            Dim installed As String = "False"
            Dim key As String = "PassedPermissionCheck"
            If DotNetNuke.Common.Globals.HostSettings.Contains((key)) Then
                installed = CStr(DotNetNuke.Common.Globals.HostSettings(key))
            End If

            If installed <> "True" Then
                RegisterClientError(Localize("UVG4NotInstalled"))
                Exit Sub
            End If
        End If
        ' This value is stored before the media checks below, so it is kept even if one of those
        ' checks then stops the save.
        Me(UPGSettingKey_Boolean.UVGIntegration) = chkUVGIntegration.Checked

        ' At least one media type must be selected.
        If (chkSupportAudios.Checked Or chkSupportFlashs.Checked Or chkSupportImages.Checked Or chkSupportVideos.Checked) = False Then
            RegisterClientError(Localize("SelectMediaTypes"))
            Exit Sub
        End If

        ' The supported-media value is a bit mask: for example, a presentation supporting Image
        ' and Video fails the Audio test because (mask And Audio) is 0, not Audio. Images are not
        ' tested.
        Dim presentationId As Integer = Utility.SafeParse(rdoPresentations.SelectedValue)
        Dim presentation As PresentationInfo = CType(Presentations(presentationId), PresentationInfo)
        Dim supportedMedias As Integer = presentation.ProviderInstance.SupportedMedia
        Dim strError As String = ""
        ' When several types fail, only the last message is shown, since each check overwrites
        ' strError (Flash over Audio over Video).
        If chkSupportVideos.Checked Then
            If (supportedMedias And PresentationMedia.Video) <> PresentationMedia.Video Then
                strError = Localize("VideoNotSupported")
            End If
        End If
        If chkSupportAudios.Checked Then
            If (supportedMedias And PresentationMedia.Audio) <> PresentationMedia.Audio Then
                strError = Localize("AudioNotSupported")
            End If
        End If
        If chkSupportFlashs.Checked Then
            If (supportedMedias And PresentationMedia.Flash) <> PresentationMedia.Flash Then
                strError = Localize("FlashNotSupported")
            End If
        End If

        If strError <> "" Then
            strError = strError.Replace("[PRESENTATION]", presentation.Name)
            RegisterClientError(strError)
            Exit Sub
        End If

        Me(UPGSettingKey_Boolean.SupportImages) = chkSupportImages.Checked
        Me(UPGSettingKey_Boolean.SupportVideos) = chkSupportVideos.Checked
        Me(UPGSettingKey_Boolean.SupportAudios) = chkSupportAudios.Checked
        Me(UPGSettingKey_Boolean.SupportFlashs) = chkSupportFlashs.Checked


        ' The roles and options of a mode are saved only when that mode is chosen, so another
        ' mode's stored values are left untouched.
        If rdoNormal.Checked = True Then
            GalleryMode = RunMode.Normal
        ElseIf rdoPersonalGallery.Checked = True Then
            GalleryMode = RunMode.PersonalGallery
            Me(UPGSettingKey_String.AuthorizedRoles) = RolePicker2.Roles
            Me(UPGSettingKey_Boolean.EncryptUserID) = chkEncryptUserID.Checked
        ElseIf rdoCommunity.Checked = True Then
            GalleryMode = RunMode.Community
            Me(UPGSettingKey_String.AuthorizedRoles) = RolePicker3.Roles
            Me(UPGSettingKey_Int.MaxAlbums) = Utility.SafeParse(cboMaxAlbums.SelectedValue)
        Else
            GalleryMode = RunMode.ProfileIntegration
        End If

        ' A presentation is written only when it differs from the global preferred one.
        If presentationId <> GlbPreferedPresentation.ItemId Then
            Me(UPGSettingKey_String.PreferedPresentation) = presentationId.ToString()
        End If
        ' Stores the Html fallback choice that LoadHtmlPresentations selects again on the next
        ' load.
        Me("FallbackChoice") = rdoHtmlPresentations.SelectedValue

        GalleryWidth = Utility.SafeParse(txtGalleryWidth.Text)
        GalleryHeight = Utility.SafeParse(txtGalleryHeight.Text)
        Me(UPGSettingKey_Boolean.ShowCopyright) = chkShowCopyright.Checked
        Me(UPGSettingKey_Boolean.LinkOriginalFile) = chkLinkOriginalFile.Checked
        Me(UPGSettingKey_Boolean.FixedThumbnailSize) = chkFixedThumbnailSize.Checked

        ' The permission cache is cleared only when the manager roles actually change.
        If Me(UPGSettingKey_String.GalleryManagers) <> RolePicker1.Roles Then
            Me(UPGSettingKey_String.GalleryManagers) = RolePicker1.Roles
            DataCache.RemoveCache("PermissionCenter" & ModuleId.ToString())
        End If

        Me(UPGSettingKey_String.FirstSortingField) = cboFirstSortingField.SelectedValue
        Me(UPGSettingKey_String.SecondSortingField) = cboSecondSortingField.SelectedValue
        If cboThirdSortingField Is Nothing = False Then
            Me(UPGSettingKey_String.ThirdSortingField) = cboThirdSortingField.SelectedValue
        End If
        Me(UPGSettingKey_String.SortOrder) = cboOrder.SelectedValue

        ' The reverse of the display conversion in Page_Load: forward slashes become backslashes.
        ServerPath = txtRootFolder.Text.Replace("/", "\")

        Me(UPGSettingKey_Int.UserQuota) = Utility.SafeParse(cboModuleUserQuota.SelectedValue)
        Me(UPGSettingKey_String.QuotaExclude) = ucQuotaExclude.Roles
        If UserInfo.IsSuperUser = True Then
            Me(UPGSettingKey_Boolean.ShowLicenseScreen) = chkShowLicenseScreen.Checked
        End If
        Me(UPGSettingKey_Boolean.ShowLinkedDownload) = chkShowLinkedDownload.Checked
        Me(UPGSettingKey_Int.AlbumLogoWidth) = Utility.SafeParse(txtAlbumLogoWidth.Text)
        Me(UPGSettingKey_Int.AlbumLogoHeight) = Utility.SafeParse(txtAlbumLogoHeight.Text)

        ' 0 is the off value, matching the check for values greater than 0 in Page_Load.
        If chkAutoSync.Checked Then
            Me(UPGSettingKey_Int.AutoSyncInterval) = Utility.SafeParse(cboAutoSync.SelectedValue)
        Else
            Me(UPGSettingKey_Int.AutoSyncInterval) = 0
        End If

        Me(UPGSettingKey_Boolean.SetPermissionByUser) = chkSetPermissionByUser.Checked
        Me("DefaultUpload") = cboDefaultUpload.SelectedValue

        ' This depends on the panel's visibility, which the mode handler sets, rather than on the
        ' profile radio button itself.
        If pnlProfileSettings.Visible Then
            Me(UPGSettingKey_String.UserKey) = txtUserKey.Text

            Dim intDataSource As Integer = -1
            ' -1 means no data source; values come from ModuleIDs added by BindDataSource, so
            ' Integer.Parse expects a number.
            If cboDataSource.SelectedValue <> "" Then
                intDataSource = Integer.Parse(cboDataSource.SelectedValue)
            End If
            ' The file system provider is notified only when the data source really changes.
            If intDataSource <> Me(UPGSettingKey_Int.DataSource) Then
                Me(UPGSettingKey_Int.DataSource) = intDataSource

                ' notify file system provider that root folders were changed
                FileSystemControllerInstance.NofityChange()
            End If
        End If


        ' View permission applies only in Normal mode; every other mode stores False.
        If rdoNormal.Checked Then
            Me(UPGSettingKey_Boolean.ViewPermission) = chkViewPermission.Checked
        Else
            Me(UPGSettingKey_Boolean.ViewPermission) = False
        End If


        ' The same role test as in Page_Load protects the portal-wide and payment settings from
        ' non-administrators.
        If UserInfo.IsSuperUser = True Or Utility.IsInRole(UserInfo.UserID, PortalSettings.AdministratorRoleName, PortalId) Then
            HostSettingsController.SetHostSettings(PortalId, "ProfileProvider", lstProfileProviders.SelectedValue)
            DataCache.RemoveCache("PreferedProfileProvider_" & PortalId.ToString())

            ' Only a positive profile module ID is stored; anything else clears the host setting
            ' to "".
            Dim profileModuleId As Integer = Utility.SafeParse(txtProfileModuleId.Text)
            If profileModuleId > 0 Then
                HostSettingsController.SetHostSettings(PortalId, "ProfileModuleId", profileModuleId.ToString())
            Else
                HostSettingsController.SetHostSettings(PortalId, "ProfileModuleId", "")
            End If

            Me(UPGSettingKey_Boolean.SellSinglePhoto) = chkSellSinglePhoto.Checked
            ' Negative prices are stored as 0, so -5 becomes "0".
            Dim price As Decimal = Utility.SafeToDecimal(txtPrice.Text)
            If price < 0 Then
                price = 0
            End If
            Me(UPGSettingKey_String.Price) = price.ToString()

            HostSettingsController.SetHostSettings(PortalId, "ProcesserId", txtProcesserId.Text)
            HostSettingsController.SetHostSettings(PortalId, "Currency", cboCurrency.SelectedValue)
            HostSettingsController.SetHostSettings(PortalId, "OrderNotification", txtOrderNotification.Text)
            HostSettingsController.SetHostSettings(PortalId, "PicnikAPIKey", txtPicnikAPIKey.Text)
            HostSettingsController.SetHostSettings(PortalId, "GoogleMapsAPIKey", txtGoogleMapsAPIKey.Text)
        End If

        Me(UPGSettingKey_Boolean.ActiveSocialIntegration) = chkActiveSocialIntegration.Checked
        Me(UPGSettingKey_String.ActiveSocialAPIKey) = txtActiveSocialAPIKey.Text

        Me(UPGSettingKey_String.WatermarkPosition) = cboWatermarkPosition.SelectedValue

        ' Cleared on every save so the permission data is built again from the new settings.
        DataCache.RemoveCache("UPGPermissionCenter_" & ModuleId.ToString())

        ' Redirecting ends the request, so nothing after it in this handler runs.
        Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(), True)
    End Sub

    ''' <summary>
    ''' Changing the selected presentation fills the size boxes with its defaults.
    ''' </summary>
    Private Sub cboPresentations_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoPresentations.SelectedIndexChanged
        Me.LoadPresentationSettings()
    End Sub

    ''' <summary>
    ''' Removes the watermark file named in the label from the gallery folder under the portal home
    ''' directory; with no watermark shown it does nothing.
    ''' </summary>
    Private Sub cmdRemoveWatermark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveWatermark.Click
        If lblWatermark.Text <> "" Then
            Utility.DeleteFile(PortalSettings.HomeDirectoryMapPath & ServerPath & "\", Path.GetFileName(lblWatermark.Text))
        Else
            Exit Sub
        End If

        ' The setting is cleared and the panels are reset to the upload state.
        Me(UPGSettingKey_String.WatermarkImage) = ""
        BindWatermark("")
    End Sub

    ''' <summary>
    ''' Handles all four run-mode buttons: it shows the matching panel or panels, marks the sender
    ''' with the active CSS class, and fills the data-source list when the profile panel appears.
    ''' </summary>
    Private Sub rdoNormal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoNormal.CheckedChanged, rdoPersonalGallery.CheckedChanged, rdoProfileIntegration.CheckedChanged, rdoCommunity.CheckedChanged
        pnlNormalSettings.Visible = rdoNormal.Checked
        pnlPersonalGallerySettings.Visible = rdoPersonalGallery.Checked
        pnlProfileSettings.Visible = rdoProfileIntegration.Checked
        pnlCommunity.Visible = rdoCommunity.Checked

        rdoCommunity.CssClass = ""
        rdoNormal.CssClass = ""
        rdoPersonalGallery.CssClass = ""
        rdoProfileIntegration.CssClass = ""

        ' The sender must be a RadioButton, or the cast throws; Page_Load passes the checked
        ' button for this reason.
        Select Case CType(sender, System.Web.UI.WebControls.RadioButton).ID
            Case rdoNormal.ID
                rdoNormal.CssClass = "UMGMenuActive"

            Case rdoPersonalGallery.ID
                rdoPersonalGallery.CssClass = "UMGMenuActive"

            Case rdoProfileIntegration.ID
                rdoProfileIntegration.CssClass = "UMGMenuActive"

            Case rdoCommunity.ID
                rdoCommunity.CssClass = "UMGMenuActive"
        End Select

        ' BindDataSource fills the list only once, so showing the profile panel again never
        ' duplicates its items.
        If pnlProfileSettings.Visible Then
            BindDataSource()
        End If

    End Sub

    ''' <summary>
    ''' Handles the three category buttons by rebinding rdoPresentations with that category's
    ''' presentations and preselecting the global preferred one; the sender is not used.
    ''' </summary>
    Private Sub rdoFullFeaturedFlash_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rdoFullFeaturedFlash.CheckedChanged, rdoSimpleFlash.CheckedChanged, rdoHtml.CheckedChanged
        rdoFullFeaturedFlash.CssClass = ""
        rdoSimpleFlash.CssClass = ""
        rdoHtml.CssClass = ""

        If rdoFullFeaturedFlash.Checked = True Then
            rdoFullFeaturedFlash.CssClass = "UMGMenuActive"

            Dim pFlash As ArrayList = PresentationController.ListByCategory("FullFlash")
            rdoPresentations.DataSource = pFlash
            rdoPresentations.DataBind()
            MakeSelection(rdoPresentations, GlbPreferedPresentation.ItemId.ToString())
        ElseIf rdoSimpleFlash.Checked = True Then
            rdoSimpleFlash.CssClass = "UMGMenuActive"

            Dim pSimpleFlash As ArrayList = PresentationController.ListByCategory("SimpleFlash")
            rdoPresentations.DataSource = pSimpleFlash
            rdoPresentations.DataBind()
            MakeSelection(rdoPresentations, GlbPreferedPresentation.ItemId.ToString())
        Else
            rdoHtml.CssClass = "UMGMenuActive"

            Dim pHtml As ArrayList = PresentationController.ListByCategory("Html")
            rdoPresentations.DataSource = pHtml
            rdoPresentations.DataBind()
            MakeSelection(rdoPresentations, GlbPreferedPresentation.ItemId.ToString())
        End If

        ' Entries that fail IsValidPresentation, checked by their display text, stay listed but
        ' cannot be selected.
        For i As Integer = 0 To rdoPresentations.Items.Count - 1
            Dim item As System.Web.UI.WebControls.ListItem = rdoPresentations.Items(i)
            If Me.IsValidPresentation(item.Text) = False Then
                item.Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Binds the Html fallback list, restores the saved "FallbackChoice" and disables entries that
    ''' fail IsValidPresentation.
    ''' </summary>
    Private Sub LoadHtmlPresentations()
        Dim pHtml As ArrayList = PresentationController.ListByCategory("Html")
        rdoHtmlPresentations.DataSource = pHtml
        rdoHtmlPresentations.DataBind()
        MakeSelection(rdoHtmlPresentations, Me("FallbackChoice"))
        For i As Integer = 0 To rdoHtmlPresentations.Items.Count - 1
            Dim item As System.Web.UI.WebControls.ListItem = rdoHtmlPresentations.Items(i)
            If Me.IsValidPresentation(item.Text) = False Then
                item.Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the module's "AmazonS3" edit control.
    ''' </summary>
    Private Sub btnAmazonS3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAmazonS3.Click
        Response.Redirect(EditUrl("AmazonS3"))
    End Sub

    ''' <summary>
    ''' With no file, an empty file or an unsupported image type, the handler returns without a
    ''' message. An old watermark with another name is deleted after the new one is uploaded.
    ''' </summary>
    Private Sub btnUploadWatermark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUploadWatermark.Click
        If fileWatermark.PostedFile Is Nothing Then
            Exit Sub
        End If

        If fileWatermark.PostedFile.ContentLength <= 0 Then
            Exit Sub
        End If

        Dim fileName As String = Path.GetFileName(fileWatermark.PostedFile.FileName)
        If Utility.IsSupportedImage(fileName) = False Then
            Exit Sub
        End If

        ' delete existing watermark when the new file has the same name.
        Dim oldWatermark As String = Me(UPGSettingKey_String.WatermarkImage)
        If oldWatermark <> "" AndAlso String.Compare(oldWatermark, fileName, True) = 0 Then
            Utility.DeleteFile(PortalSettings.HomeDirectoryMapPath & ServerPath & "\", Me(UPGSettingKey_String.WatermarkImage))
        End If

        ' upload watermark file.
        Dim errorCode As String = Utility.SafeUpload(PortalId, PortalSettings.HomeDirectoryMapPath & ServerPath & "\", fileWatermark.PostedFile, False)
        ' An empty error code means the upload worked; only then is a differently named old file
        ' deleted and the new name saved, so a failed upload keeps the old watermark.
        If errorCode = "" Then
            If oldWatermark <> "" AndAlso String.Compare(oldWatermark, fileName, True) <> 0 Then
                Utility.DeleteFile(PortalSettings.HomeDirectoryMapPath & ServerPath & "\", oldWatermark)
            End If
            Me(UPGSettingKey_String.WatermarkImage) = fileName
            ' The Settings collection held by this control is updated as well as the stored
            ' setting, so it carries the new name too.
            Settings(UPGSettingKey_String.WatermarkImage.ToString()) = fileName
            BindWatermark(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Stores the sort choices on screen without pressing Update, then resorts each album of this
    ''' module.
    ''' </summary>
    Private Sub btnResortAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResortAll.Click
        Me(UPGSettingKey_String.FirstSortingField) = cboFirstSortingField.SelectedValue
        Me(UPGSettingKey_String.SecondSortingField) = cboSecondSortingField.SelectedValue
        If cboThirdSortingField Is Nothing = False Then
            Me(UPGSettingKey_String.ThirdSortingField) = cboThirdSortingField.SelectedValue
        End If
        Me(UPGSettingKey_String.SortOrder) = cboOrder.SelectedValue

        ' Resorts albums one by one; with no albums the loop does nothing and the message reports
        ' 0.
        Dim albums As ArrayList = AlbumController.List(ModuleId)
        For i As Integer = 0 To albums.Count - 1
            Dim album As AlbumInfo = DirectCast(albums(i), AlbumInfo)
            PhotoController.ResortAlbum(album.ItemId, ModuleId)
        Next
        ' "[X]" in the localized message becomes the album count; for 3 albums it reads "3".
        RegisterClientError(Localize("XAlbumsResorted").Replace("[X]", albums.Count.ToString()))
    End Sub

#End Region

End Class
