' Lists every content item waiting for approval across the portal's wrapped modules, and lets an
' approver act on the rows they check. Page_Load runs the security check first, then binds only on
' the first request. DataBind picks the modules whose latest history entry is AwaitingApproval and
' gathers their AwaitingApproval contents. As each row binds, it stores the module and content IDs
' in hidden fields. On postback, the moderation control's Modify event reads the checked rows back
' from those fields, grouped by module. It runs the workflow once per module, shows the returned
' messages, and rebinds.
Imports System.Collections.Generic
Imports System.Linq
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Skins.Controls
Imports DotNetNuke.Entities.Modules
Imports Constants = Pelviza.DNN.Modules.ModuleWorkflows.Business.Constants
Imports StatusType = Pelviza.DNN.Modules.ModuleWorkflows.Business.StatusType
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business

Imports DotNetNuke.Services.Cache
Imports Pelviza.DNN.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Pelviza.Services
Imports Pelviza.DNN
Imports Pelviza.DNN.UI
Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls

Namespace UI.Controls

    Public MustInherit Class ApproveContents
        Inherits ContentListingBase

#Region "Control Declarations"

        Protected WithEvents grdContents As GridView
        Protected WithEvents lblNoContents As Label
        Protected WithEvents ctlModeration As Moderation

#End Region

        Private _TokenReplace As AdvancedTokenReplace

#Region " Page_Load Event Handler "


        ''' <summary>
        ''' Redirect with endResponse True stops the request, so an anonymous user never reaches the
        ''' permission check. Approval rights come from the parent's cached CanPerformAction table.
        ''' </summary>
        Private Sub CheckSecurity()
            If Not Me.Request.IsAuthenticated Then
                Me.Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(Me.ParentContentModuleBase.TabId, "NotAuthenticated"), True)
            End If
            If Not Me.ParentContentModuleBase.CanPerformAction(Security.WorkFlowPermission.Aprove) Then
                Me.Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(Me.ParentContentModuleBase.TabId, "NotAuthorized"), True)
            End If
        End Sub

        Public Overrides Sub DataBind()

            ' The candidates are the modules that WorkflowController reports as wrapped for this
            ' portal.
            Dim _WrappedModules As List(Of DotNetNuke.Entities.Modules.ModuleInfo) = WorkflowController.GetWrappedModules(ParentModuleBase.PortalId, -1)

            Dim _AwaitingApprovalModules As New List(Of DotNetNuke.Entities.Modules.ModuleInfo)

            Dim _LastAction As Business.HistoryInfo

            ' A module qualifies only when its most recent history entry, of any status, is
            ' AwaitingApproval. A module that once awaited approval but was later approved is
            ' skipped.
            For Each _Module In _WrappedModules
                _LastAction = HistoryController.GetLastAction(WorkflowTarget.Modules, _Module.ModuleID, StatusType.Any)
                If _LastAction.StatusID = StatusType.AwaitingApproval Then
                    _AwaitingApprovalModules.Add(_Module)
                End If
            Next


            Dim _ContentList As New List(Of ContentInfo)

            Dim _ContentController As New ContentController()

            ' Only contents that are themselves AwaitingApproval are collected. They are appended
            ' module by module, so grid order follows the order of the wrapped-module list.
            For Each _Module In _AwaitingApprovalModules
                _ContentList.AddRange(_ContentController.GetContentList(_Module.ModuleID, StatusType.AwaitingApproval))
            Next

            ' The list is kept on the base class's ContentList property before the grid is bound
            ' to it.
            Me.ContentList = _ContentList



            grdContents.DataSource = Me.ContentList
            grdContents.DataBind()

            'show, hide and response to empty list
            If ((grdContents.Rows.Count = 0)) Then
                ' With no rows, the moderation control is hidden along with the grid, so no
                ' transition can be submitted against an empty selection.
                Me.lblNoContents.Visible = True
                Me.lblNoContents.Text = Localization.GetString("NoContentsMessage.Text", LocalResourceFile)
                Me.grdContents.Visible = False
                Me.ctlModeration.Visible = False
            Else
                Me.lblNoContents.Visible = False
                Me.grdContents.Visible = True
                ' The moderation control is set to the approve transition on every non-empty bind.
                ctlModeration.ModerationMode = WorkflowTransition.Aprove
                ctlModeration.EnableLocalize = False
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds the selection from the grid's hidden fields and groups content IDs by module
        ''' ID. For example, checked rows (module 5, content 10), (5, 11) and (7, 3) give {5: [10,
        ''' 11], 7: [3]}. Unchecked rows are ignored. A blank hidden field makes Integer.Parse
        ''' throw, and the calling handler catches that.
        ''' </summary>
        Private Function GetCheckedContents() As Dictionary(Of Integer, List(Of Integer))

            Dim _ContentController As New Business.ContentController()
            Dim _ItemCount As Integer = 0
            Dim _Contents As New Dictionary(Of Integer, List(Of Integer))


            ' Page_Load binds only on the first request, so on the postback that raises Modify
            ' these are the rows rebuilt from the previous render, with the user's checkbox
            ' states.
            For _ItemCount = 0 To Me.grdContents.Rows.Count - 1
                Dim _RowItem As GridViewRow = Me.grdContents.Rows(_ItemCount)
                Dim _ChkBox As CheckBox = CType(_RowItem.FindControl("chkContent"), CheckBox)

                If _ChkBox.Checked = False Then
                    Continue For
                End If

                Dim _ModuleIdControl As HiddenField = CType(_RowItem.FindControl("ctlModuleId"), HiddenField)
                Dim _ContentIdControl As HiddenField = CType(_RowItem.FindControl("ctlContentId"), HiddenField)

                Dim _TempModuleId As Integer = Integer.Parse(_ModuleIdControl.Value)
                Dim _TempContentId As Integer = Integer.Parse(_ContentIdControl.Value)
                If Not _Contents.ContainsKey(_TempModuleId) Then
                    _Contents.Add(_TempModuleId, New List(Of Integer))
                End If
                _Contents(_TempModuleId).Add(_TempContentId)

            Next

            Return _Contents

        End Function

        ''' <summary>
        ''' The security check runs on every request, including postbacks. Binding is skipped on
        ''' postback so the posted checkbox states survive until the Modify handler reads them.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Try

                CheckSecurity()

                If Not IsPostBack Then
                    DataBind()
                End If

            Catch exc As Exception

                'Module failed to load
                ProcessModuleLoadException(Me, exc)

            End Try
        End Sub

#End Region

#Region " Control Events "

        ''' <summary>
        ''' Runs the workflow separately for each module in the selection, passing only that
        ''' module's content IDs and its own wrapper settings.
        ''' </summary>
        Protected Sub ctlModeration_Modify(ByVal sender As Object, ByVal e As WorkflowEventArgs) Handles ctlModeration.Modify
            Try

                Dim _Contents As Dictionary(Of Integer, List(Of Integer)) = GetCheckedContents()

                Dim _ModuleController As New ModuleController

                For Each _moduleid In _Contents.Keys
                    Dim _WrapperModule As DotNetNuke.Entities.Modules.ModuleInfo = _ModuleController.GetModule(_moduleid, -1, False)
                    Dim _contentids As List(Of Integer) = _Contents(_moduleid)
                    Dim currentSettings As WrapperSettings = Pelviza.DNN.Settings.SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, _moduleid)
                    ' The same event args object is reused across modules, so EditMode is
                    ' overwritten with each module's setting just before that module is processed.
                    e.EditMode = currentSettings.EditContentMode
                    Dim _States As Dictionary(Of String, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType) = ModuleWorkflows.Business.WorkflowController.ProcessWorkflowEvent(e, _WrapperModule.ModuleID, _WrapperModule.TabID, SharedResourceFile, currentSettings, Me.ParentModuleBase.UserInfo, _contentids)

                    ' Each key is a message text and its value is the message type, shown on the
                    ' parent module.
                    For Each _State As String In _States.Keys
                        DotNetNuke.UI.Skins.Skin.AddModuleMessage(Me.ParentModuleBase, _State, _States.Item(_State))
                    Next
                Next


                'force rebind because rownumber has been lost
                'due to changed statuses
                DataBind()

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

        ''' <summary>
        ''' Only data rows are filled; header and footer rows are skipped.
        ''' </summary>
        Protected Sub grdContents_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdContents.RowDataBound

            If e.Row.RowType = DataControlRowType.DataRow Then

                Dim _Content As ContentInfo = DirectCast(e.Row.DataItem, ContentInfo)

                Dim ctlView As HyperLink
                Dim _ModuleIdControl As HiddenField = CType(e.Row.FindControl("ctlModuleId"), HiddenField)
                Dim _ContentIdControl As HiddenField = CType(e.Row.FindControl("ctlContentId"), HiddenField)

                ' These hidden values are what GetCheckedContents parses on postback, so they must
                ' stay integers.
                _ModuleIdControl.Value = _Content.ModuleID.ToString()
                _ContentIdControl.Value = _Content.ContentID.ToString()

                ctlView = CType(e.Row.FindControl("cmdViewContent"), HyperLink)

                Dim _ModuleController As New ModuleController
                Dim _Module As ModuleInfo = _ModuleController.GetModule(_Content.ModuleID, -1, False)

                ' The view link opens the module's tab with the DisplayStatus query parameter set
                ' to the enum name of AwaitingApproval.
                ctlView.NavigateUrl = Globals.NavigateURL(_Module.TabID, Nothing, Constants.HTTP.DisplayStatus & "=" & StatusType.AwaitingApproval.ToString())

                Dim _TemplateLiteral As Literal = CType(e.Row.FindControl("ctlContent"), Literal)

                'Bind "Content" data item to template placeholders
                Dim _ContentTemplate As String = Localization.GetString(Constants.Content.ContentTemplateKey, SharedResourceFile)

                ' Tokens in the shared content template resolve against this row's ContentInfo
                ' under the "content" prefix.
                Dim _TokenReplace As New AdvancedTokenReplace(SharedResourceFile, _Content, "content")

                _ContentTemplate = _TokenReplace.ReplaceAllTokens(_ContentTemplate)

                ' The resolved template is HTML-decoded, so encoded entities render as markup in
                ' the Literal.
                _TemplateLiteral.Text = HtmlDecode(_ContentTemplate)

            End If

        End Sub

#End Region

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()

            ' Set during Init, before Page_Load and DataBind run.
            Me.MyFileName = "ApproveContents.ascx"
        End Sub

#End Region

    End Class

End Namespace
