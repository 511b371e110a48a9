Imports System.Web.UI
Imports System.Diagnostics
Imports System.Web.UI.HtmlControls
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.UI.WebControls
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports Pelviza.DNN.Security.Trial
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Services
Imports DotNetNuke.Entities.Users
Imports System.Web.UI.WebControls
Imports DotNetNuke.Security


Namespace UI.Controls

    ''' <summary>
    ''' Settings page that wraps a module's own settings control. At Init it loads the "Settings"
    ''' control of the module definition stored in WrapperSettings.ModuleDefId into pnlSpecific.
    ''' LoadSettings and UpdateSettings handle the wrapper's checkboxes and blog dropdowns first,
    ''' then pass the call on to that control.
    ''' </summary>
    Public MustInherit Class SettingsWrapper
        Inherits ModuleSettingsBase

#Region " Controls "


        Protected WithEvents chkIsModerated As System.Web.UI.WebControls.CheckBox

        Protected WithEvents chkIsCategoriesEnabled As System.Web.UI.WebControls.CheckBox

        Protected WithEvents chkAllowFallBack As System.Web.UI.WebControls.CheckBox

        Protected WithEvents chkCanLinkContent As System.Web.UI.WebControls.CheckBox

        Protected WithEvents chkApplyTokenReplace As System.Web.UI.WebControls.CheckBox

        Protected WithEvents chkCanReactOnBlog As System.Web.UI.WebControls.CheckBox

        Protected WithEvents pnlBlogLocationInfo As System.Web.UI.WebControls.Panel

        Protected WithEvents lblMessage As System.Web.UI.WebControls.Label

        Protected WithEvents lblTabModuleBlog As System.Web.UI.UserControl

        Protected WithEvents ddlTabModuleBlog As System.Web.UI.WebControls.DropDownList

        Protected WithEvents lblModuleBlog As System.Web.UI.UserControl

        Protected WithEvents ddlModuleBlog As System.Web.UI.WebControls.DropDownList

        Protected WithEvents lblTabModuleViewBlog As System.Web.UI.UserControl

        Protected WithEvents ddlTabModuleViewBlog As System.Web.UI.WebControls.DropDownList

        Protected WithEvents lblModuleViewBlog As DotNetNuke.UI.UserControls.LabelControl


        Protected WithEvents ddlModuleViewBlog As DropDownList

#End Region

#Region " Secured controls "


        Protected WithEvents dshSpecific As DotNetNuke.UI.UserControls.SectionHeadControl


        Protected WithEvents tblSpecific As System.Web.UI.HtmlControls.HtmlTable


        Protected WithEvents rowspecifichelp As System.Web.UI.HtmlControls.HtmlTableRow

        Protected WithEvents imgSpecificHelp As System.Web.UI.WebControls.Image


        Protected WithEvents lnkSpecificHelp As System.Web.UI.WebControls.HyperLink


        Protected WithEvents lblSpecificSettingsHelp As System.Web.UI.WebControls.Label

        Protected WithEvents pnlSpecific As System.Web.UI.WebControls.Panel


        Protected WithEvents ProviderSettings As PropertyEditorControl

#End Region

#Region " Fields "


        ''' <summary>
        ''' Cache behind the WrapperSettings property; it stays Nothing until first read.
        ''' </summary>
        Private _WrapperSettings As WrapperSettings

        ''' <summary>
        ''' Set only by InjectWrappedSettings, and only when a settings control was found;
        ''' LoadSettings and UpdateSettings both test it for Nothing before use.
        ''' </summary>
        Protected ctlSpecific As ModuleSettingsBase

#End Region

#Region " Properties "


        ''' <summary>
        ''' Read once per request for whatever ModuleId holds at first access. InjectWrappedSettings
        ''' may replace ModuleID from the query string before its first read, so the cache follows
        ''' that id. UpdateSettings changes this same object and then saves it.
        ''' </summary>
        Public ReadOnly Property WrapperSettings As WrapperSettings
            Get
                If _WrapperSettings Is Nothing Then
                    _WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, Me.ModuleId)
                End If
                Return _WrapperSettings
            End Get
        End Property

#End Region

#Region " Methods "


        Public Overrides Sub LoadSettings()


            Dim objTrialController As TrialController

            objTrialController = TrialController.Instance(New TrialProvider)

            ' When LimitModule returns True the feature controls are disabled but still filled
            ' from stored settings below; chkApplyTokenReplace stays enabled.
            objTrialController.LimitView(Me)
            If objTrialController.LimitModule(Me) Then

                Me.chkIsModerated.Enabled = False

                Me.chkIsCategoriesEnabled.Enabled = False

                Me.chkCanReactOnBlog.Enabled = False
                Me.chkCanLinkContent.Enabled = False
                Me.pnlBlogLocationInfo.Enabled = False

                Me.chkAllowFallBack.Enabled = False


            End If

            ' Checkbox states are reassigned from stored settings on every call, postbacks
            ' included, whereas the dropdowns below are bound only on the first request.
            Me.chkApplyTokenReplace.Checked = Me.WrapperSettings.ApplyTokenReplace
            Me.chkIsModerated.Checked = Me.WrapperSettings.IsModerated
            Me.chkIsCategoriesEnabled.Checked = Me.WrapperSettings.IsCategoriesEnabled
            Me.chkCanReactOnBlog.Checked = Me.WrapperSettings.CanReactOnBlog
            Me.chkCanLinkContent.Checked = Me.WrapperSettings.CanLinkContent
            Me.chkAllowFallBack.Checked = Me.WrapperSettings.AllowFallBack

            If Not Page.IsPostBack Then

                Dim objModules As New ModuleController()

                Me.ddlTabModuleViewBlog.DataSource = DotNetNuke.Common.Globals.GetPortalTabs(Me.PortalSettings.DesktopTabs, -1, False, True, False, False, True)
                Me.ddlTabModuleViewBlog.DataBind()
                ' The stored tab id must match an item in the bound list, because a ListControl
                ' rejects a SelectedValue that has no matching item.
                Me.ddlTabModuleViewBlog.SelectedValue = Me.WrapperSettings.BlogViewTabId

                ' Must follow the tab selection above, since the module list is built from the tab
                ' now selected.
                Me.ddlModuleViewBlog.DataSource = objModules.GetTabModules(CInt(ddlTabModuleViewBlog.SelectedValue)).Values
                Me.ddlModuleViewBlog.DataBind()

                Me.ddlModuleViewBlog.SelectedValue = Me.WrapperSettings.BlogViewModId


                Me.ddlTabModuleBlog.DataSource = DotNetNuke.Common.Globals.GetPortalTabs(Me.PortalSettings.DesktopTabs, -1, False, True, False, False, True)
                Me.ddlTabModuleBlog.DataBind()
                Me.ddlTabModuleBlog.SelectedValue = Me.WrapperSettings.BlogTabId

                ' Same pattern as the view-blog pair: bind tabs, select the stored tab, then list
                ' that tab's modules and select the stored module.
                Me.ddlModuleBlog.DataSource = objModules.GetTabModules(CInt(ddlTabModuleBlog.SelectedValue)).Values
                Me.ddlModuleBlog.DataBind()

                Me.ddlModuleBlog.SelectedValue = Me.WrapperSettings.BlogModId

            End If

            ' Matches the logic in chkCanReactOnBlog_CheckedChanged, so the panel starts in the
            ' same state the handler would give it.
            If chkCanReactOnBlog.Checked Then
                Me.pnlBlogLocationInfo.Visible = True
            Else
                Me.pnlBlogLocationInfo.Visible = False
            End If

            ' The injected control loads after the wrapper's own settings; header and table are
            ' shown only when a control was injected at Init.
            If Not Me.ctlSpecific Is Nothing Then
                Me.ctlSpecific.LoadSettings()
                ' in case something went wrong in the specific loading - don't show an empty header
                Me.dshSpecific.Visible = True
                Me.tblSpecific.Visible = True
            Else
                Me.dshSpecific.Visible = False
                Me.tblSpecific.Visible = False
            End If


        End Sub

        ''' <summary>
        ''' Copies every wrapper control into the cached settings and saves them under ModuleId. It
        ''' then pushes AllowFallBack alone to each localized linked module, and finally lets the
        ''' injected control save its own settings.
        ''' </summary>
        Public Overrides Sub UpdateSettings()

            Me.WrapperSettings.ApplyTokenReplace = Me.chkApplyTokenReplace.Checked
            Me.WrapperSettings.IsModerated = Me.chkIsModerated.Checked
            Me.WrapperSettings.IsCategoriesEnabled = Me.chkIsCategoriesEnabled.Checked
            Me.WrapperSettings.CanReactOnBlog = Me.chkCanReactOnBlog.Checked
            ' If a dropdown has no items, SelectedValue is an empty string and CInt throws, so the
            ' save needs a selection in all four lists.
            Me.WrapperSettings.BlogViewTabId = CInt(Me.ddlTabModuleViewBlog.SelectedValue)
            Me.WrapperSettings.BlogViewModId = CInt(Me.ddlModuleViewBlog.SelectedValue)
            Me.WrapperSettings.BlogTabId = CInt(Me.ddlTabModuleBlog.SelectedValue)
            Me.WrapperSettings.BlogModId = CInt(Me.ddlModuleBlog.SelectedValue)
            Me.WrapperSettings.CanLinkContent = Me.chkCanLinkContent.Checked
            Me.WrapperSettings.AllowFallBack = Me.chkAllowFallBack.Checked

            SettingsController.SetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, Me.ModuleId, Me.WrapperSettings)

            'Update all localized modules with special flags
            Dim tmpLink As List(Of AdditionalModuleAttributesInfo) = MwLinkController.GetLocalizedModuleLinkList(Me.ModuleId)

            ' Each linked module's settings are loaded, only AllowFallBack is overwritten, and its
            ' other settings are written back as they were read.
            If Not tmpLink Is Nothing Then
                For Each curLink As AdditionalModuleAttributesInfo In tmpLink
                    Dim localizedWrapperSettings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, curLink.ModuleId)
                    localizedWrapperSettings.AllowFallBack = chkAllowFallBack.Checked
                    SettingsController.SetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, curLink.ModuleId, localizedWrapperSettings)
                Next
            End If

            If Not ctlSpecific Is Nothing Then
                Me.ctlSpecific.UpdateSettings()
            End If
        End Sub

        ''' <summary>
        ''' Runs from Page_Init so the dynamically loaded control exists before view state and
        ''' postback data are processed and before LoadSettings or UpdateSettings call it.
        ''' </summary>
        Private Sub InjectWrappedSettings()
            Dim arrSpecificControls As ArrayList
            Dim objModules As ModuleController
            Dim currentModule As ModuleInfo
            Dim moduleControlId As Integer


            Dim objModuleControls As ModuleControlController
            Dim objModuleControl As ModuleControlInfo

            objModules = New ModuleController

            Dim typeName As String

            objModuleControls = New ModuleControlController
            arrSpecificControls = New ArrayList

            ' A ModuleId in the query string overrides the configured module id; Integer.Parse
            ' throws if that value is not numeric.
            If Not Me.Request.QueryString("ModuleId") Is Nothing Then
                'reconstruct a pseudo context for the module to trick dnn
                ' to setting the ModuleID in the module settings base
                Me.ModuleConfiguration.ModuleID = Integer.Parse(Me.Request.QueryString("ModuleId"))
            End If

            currentModule = objModules.GetModule(ModuleId, TabId, False)

            ' A value of -1 means no wrapped module definition, so nothing is injected and
            ' ctlSpecific stays Nothing.
            moduleControlId = Me.WrapperSettings.ModuleDefId

            If Not currentModule Is Nothing AndAlso moduleControlId <> -1 Then

                ' Update this module
                Me.ModuleConfiguration.TabModuleID = currentModule.TabModuleID

                ' Only the first control registered under the "Settings" key for this definition
                ' is used.
                arrSpecificControls = ModuleControlController.GetModuleControlsByKey("Settings", moduleControlId)

                If arrSpecificControls.Count > 0 Then
                    objModuleControl = CType(arrSpecificControls(0), ModuleControlInfo)

                    ' The ID is the file name after the last slash, e.g.
                    ' "DesktopModules/X/Settings.ascx" gives the path
                    ' "~/DesktopModules/X/Settings.ascx" and the ID "Settings.ascx".
                    typeName = "~/" & objModuleControl.ControlSrc
                    ctlSpecific = CType(Me.LoadControl(typeName), ModuleSettingsBase)
                    ctlSpecific.ID = typeName.Substring(typeName.LastIndexOf("/") + 1)
                    ' The control gets a fresh ModuleInfo carrying only ModuleID and TabModuleID,
                    ' copied from this wrapper after the query-string override.
                    ctlSpecific.ModuleConfiguration = New ModuleInfo
                    ctlSpecific.ModuleConfiguration.ModuleID = ModuleId
                    ctlSpecific.ModuleConfiguration.TabModuleID = TabModuleId

                    ' Set Section Header Text
                    dshSpecific.Text = Localization.LocalizeControlTitle(objModuleControl.ControlTitle, objModuleControl.ControlSrc, "settings")

                    pnlSpecific.Controls.Add(ctlSpecific)

                    ' The help row is shown only when the injected control's resource file has
                    ' non-empty "ModuleHelp.Text"; the link opens the Help view for this control
                    ' id and module.
                    If Localization.GetString("ModuleHelp.Text", ctlSpecific.LocalResourceFile) <> "" Then
                        ' Set Help Text
                        rowspecifichelp.Visible = True
                        imgSpecificHelp.AlternateText = Localization.GetString("ModuleHelp.Action", "~/App_GlobalResources/GlobalResources.resx")
                        lnkSpecificHelp.Text = Localization.GetString("ModuleHelp.Action", "~/App_GlobalResources/GlobalResources.resx")
                        lnkSpecificHelp.NavigateUrl = NavigateURL(TabId, "Help", "ctlid=" + objModuleControl.ModuleControlID.ToString, "moduleid=" & ModuleId)
                    Else
                        rowspecifichelp.Visible = False
                    End If
                End If
            End If

        End Sub

#End Region

#Region " Web Form Designer Generated Code "

        Private designerPlaceholderDeclaration As System.Object

        'This call is required by the Web Form Designer.
        <DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        ''' <summary>
        ''' Injection happens at Init rather than Load so the child control is in the tree early
        ''' enough to keep its posted state.
        ''' </summary>
        Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()

            Me.InjectWrappedSettings()
        End Sub

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Rebinds the view-blog module list to the modules of the newly chosen tab; any exception
        ''' is caught and discarded.
        ''' </summary>
        Private Sub ddlTabModuleViewBlog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlTabModuleViewBlog.SelectedIndexChanged
            Try

                Dim objModules As New ModuleController()
                Me.ddlModuleViewBlog.DataSource = objModules.GetTabModules(CInt(ddlTabModuleViewBlog.SelectedValue)).Values
                Me.ddlModuleViewBlog.DataBind()

            Catch exc As Exception  'Module failed to load
            End Try
        End Sub

        ''' <summary>
        ''' Same as the view-blog handler, applied to the blog tab and module lists.
        ''' </summary>
        Private Sub ddlTabModuleBlog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlTabModuleBlog.SelectedIndexChanged
            Try

                Dim objModules As New ModuleController()
                Me.ddlModuleBlog.DataSource = objModules.GetTabModules(CInt(Me.ddlTabModuleBlog.SelectedValue)).Values
                Me.ddlModuleBlog.DataBind()

            Catch exc As Exception  'Module failed to load
            End Try
        End Sub


        ''' <summary>
        ''' Shows the blog location panel only while the checkbox is checked, the same rule
        ''' LoadSettings applies.
        ''' </summary>
        Private Sub chkCanReactOnBlog_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCanReactOnBlog.CheckedChanged

            If Me.chkCanReactOnBlog.Checked Then
                Me.pnlBlogLocationInfo.Visible = True
            Else
                Me.pnlBlogLocationInfo.Visible = False
            End If

        End Sub
#End Region

    End Class

End Namespace
