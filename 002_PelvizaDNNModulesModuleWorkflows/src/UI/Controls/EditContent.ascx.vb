' Lets an editor pick one of three content actions from an enum-driven list and then do one of
' three things: wrap an existing module in this workflow module, change the edit mode of an
' existing wrapper, or create a new module on a chosen page and wrap it. The action combo drives
' everything. BindModuleSelector decides which modules the selector lists and whether it works on
' an existing or a new module. BindEditTypes shows or hides the edit-mode and go-to-draft rows and
' points the edit-mode and localization controls at the selected module. cmdProcess_Click reads
' the selector's SelectedModule and the localization choice, calls WorkflowController, and then
' either shows a module message or redirects, while a trial check on every load can disable the
' process button.
#Region " Namespaces "

Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Common
Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls
Imports Pelviza.DNN.Security.Trial
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.UI
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Skins
Imports DotNetNuke.UI.Skins.Controls

#End Region

Namespace UI.Controls
    Partial Public Class EditContent
        Inherits WorkflowModuleBase

#Region " Event Handlers "

        ''' <summary>
        ''' Page_Init runs when the control is initialized.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' </remarks>
        Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
            ' The action list is filled and defaulted only on the first request; on postbacks the
            ' list keeps its items and the user's selection through view state.
            If Not IsPostBack Then
                BindLayout()
            End If
        End Sub

        ''' <summary>
        ''' The Page_Load server event handler on this page is used to bind the controls of the page.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' </remarks>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            Try


                ' The first request configures the selector and the rows; on postbacks only row
                ' visibility is recomputed from the current action, and the selector is
                ' reconfigured only when the action itself changes, in
                ' cboActions_SelectedIndexChanged.
                If Not IsPostBack Then
                    BindData()
                Else 
                    BindEditTypes()
                End If

                'limit maximal count of wrapped modules
                Dim ctl As TrialController = TrialController.Instance(New TrialProvider())
                ' LimitEdit is applied on every request, and when LimitModule returns True the
                ' process button is disabled, which blocks all three actions while leaving the
                ' Return button usable.
                ctl.LimitEdit(Me)
                If ctl.LimitModule(Me) Then
                    cmdProcess.Enabled = False
                End If

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

        ''' <summary>
        ''' When user toggle Action ComboBox selectedIndex
        ''' </summary>
        ''' <param name="sender">The object thta sends the event</param>
        ''' <param name="e">The event arguments</param>
        ''' <remarks>
        ''' </remarks>
        Protected Sub cboActions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cboActions.SelectedIndexChanged
            Try

                ' Page_Load has already recomputed the rows for the new action; this call also
                ' reconfigures and rebinds the selector, because which modules it lists and
                ' whether it targets an existing or new module depend on the action.
                BindData()

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

        Private Sub ctlModuleSelector_ModuleSelected(ByVal sender As Object, ByVal e As SelectedModuleEventArgs) _
             Handles ctlModuleSelector.ModuleSelected
            Try

                ' Picking another module must re-target the edit-mode and localization controls,
                ' which BindEditTypes does only for an existing wrapper in EditWrappedModule.
                BindEditTypes()

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

        Private Sub ctlModuleSelector_ModuleTypeChanged(ByVal sender As Object, ByVal e As ModuleTypeChangedEventArgs) _
            Handles ctlModuleSelector.ModuleTypeChanged
            Try


                ' Switching between existing and new changes the ModuleType that BindEditTypes
                ' tests before re-targeting the edit-mode control.
                BindEditTypes()

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

        ''' <summary>
        ''' This process according to selected option.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' </remarks>
        Protected Sub cmdProcess_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdProcess.Click
            Try
                ' The selector's current choice is read once and used both by the chosen action
                ' and by the rebinding after the Select Case.
                Dim mySelector As SelectedModuleEventArgs = ctlModuleSelector.SelectedModule


                Dim localizedMode As String
                Dim tabModuleId As Integer

                Select Case GetEnum(Of ContentActionMode)(cboActions.SelectedValue)
                    Case ContentActionMode.AddWrappedModule
                        ' A ModuleId of -1 means nothing is picked in the selector, which yields a
                        ' yellow warning instead of a controller call.
                        If mySelector.ModuleId <> -1 Then
                            tabModuleId = mySelector.ModuleId
                            ' An empty string is passed when the localization control is not in
                            ' Localized mode; otherwise the locale chosen there is passed.
                            localizedMode = ""

                            'put here the locale mode
                            If ctlLocalizationMode.LocalizationMode = LocalizationMode.Localized Then
                                localizedMode = ctlLocalizationMode.SelectedLocale
                            End If

                            ' Wrapping happens only when the selector is in Existing mode, which
                            ' BindModuleSelector sets for this action; the selected module's id
                            ' goes in first, this control's own ModuleId second, and False in the
                            ' slot that EditNewModule fills from the go-to-draft box.
                            If mySelector.ModuleType = ModuleType.Existing Then
                                WorkflowController.WrapExistingModule(tabModuleId, ModuleId, False, localizedMode)
                                Skin.AddModuleMessage(Me, Localization.GetString("ModuleWrapped", LocalResourceFile),
                                                      ModuleMessage.ModuleMessageType.GreenSuccess)
                            End If
                        Else
                            Skin.AddModuleMessage(Me, Localization.GetString("NoModuleSelected", LocalResourceFile),
                                                  ModuleMessage.ModuleMessageType.YellowWarning)
                        End If

                    Case ContentActionMode.EditWrappedModule
                        If mySelector.ModuleId <> -1 Then
                            Dim newLocalizedMode As String = ""
                            Dim wrapperId As Integer
                            'put here the locale mode
                            If ctlLocalizationMode.LocalizationMode = LocalizationMode.Localized Then
                                newLocalizedMode = ctlLocalizationMode.SelectedLocale
                            End If

                                ' In this action the selector lists wrappers, so the selected id
                                ' is a wrapper module whose WrapperSettings are read from its
                                ' module-settings scope and handed to the Change transition
                                ' together with the edit mode picked in ctlEditContentMode and the
                                ' current user.
                                wrapperId = mySelector.ModuleId
                                Dim settings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, wrapperId)

                            WorkflowController.ProcessWorkflowModuleTransition(WorkflowTransition.Change, _
                                                                               Me.ctlEditContentMode.EditContentMode, _
                                                                               wrapperId, _
                                                                               settings, _
                                                                               UserInfo, _
                                                                               Nothing, Nothing, newLocalizedMode)


                            ' After the change the browser goes to the selected module's page with
                            ' DisplayStatus=1 in the query string, the same URL EditNewModule uses
                            ' when go-to-draft is ticked.
                            Response.Redirect(
                                NavigateURL(mySelector.TabId, "", Constants.http.DisplayStatus & "=" & 1))

                        Else
                            Skin.AddModuleMessage(Me, Localization.GetString("NoModuleSelected", LocalResourceFile),
                                                  ModuleMessage.ModuleMessageType.YellowWarning)
                        End If

                    Case ContentActionMode.EditNewModule
                        Dim newLocalizedMode As String = ""
                        'put here the locale mode
                        If ctlLocalizationMode.LocalizationMode = LocalizationMode.Localized Then
                            newLocalizedMode = ctlLocalizationMode.SelectedLocale
                        End If

                        ' Page, desktop module and title must all be set before anything is
                        ' created; the checks below report only the first missing one, in that
                        ' order. Example: a page picked but no desktop module gives
                        ' NoDesktopModuleSelected even if the title is also empty.
                        If mySelector.TabId <> Null.NullInteger And mySelector.DesktopModuleId <> Null.NullInteger And
                          mySelector.ModuleTitle <> Null.NullString Then

                            ' Call the method creates the new module and returns the tabmoduleid of the new module 

                            Dim tabModuleId_newModule As Integer = _
                             WorkflowController.AddNewModule(ModuleConfiguration, mySelector.TabId, _
                                                             mySelector.ModuleTitle, mySelector.DesktopModuleId)

                            ' Wrapped the new module with the tabmoulde id it has been created 
                            WorkflowController.WrapExistingModule(tabModuleId_newModule, ModuleId, _
                                                                  Me.chkBoxGoToDraft.Checked, newLocalizedMode)

                            ' Ticked, the redirect carries DisplayStatus=1; unticked, it goes to
                            ' the plain page URL.
                            If Me.chkBoxGoToDraft.Checked Then
                                ' Redirect to page with new module in edit mode 
                                Response.Redirect(
                                    NavigateURL(mySelector.TabId, "", Constants.http.DisplayStatus & "=" & 1))
                            Else
                                Response.Redirect(NavigateURL(mySelector.TabId))
                            End If

                        Else
                            If mySelector.TabId = Null.NullInteger Then
                                Skin.AddModuleMessage(Me,
                                                     Localization.GetString("NoPageSelected", LocalResourceFile),
                                                     ModuleMessage.ModuleMessageType.RedError)
                            ElseIf mySelector.DesktopModuleId = Null.NullInteger Then
                                Skin.AddModuleMessage(Me,
                                                     Localization.GetString("NoDesktopModuleSelected",
                                                                            LocalResourceFile),
                                                     ModuleMessage.ModuleMessageType.RedError)
                            Else
                                Skin.AddModuleMessage(Me,
                                                      Localization.GetString("NoModuleTitle", LocalResourceFile),
                                                      ModuleMessage.ModuleMessageType.RedError)
                            End If
                        End If
                End Select
                'reinit of seleciotr
                ctlModuleSelector.SelectedModuleId = mySelector.ModuleId
                ' Reached only when no redirect happened; restoring the selected id before
                ' DataBind keeps the user's pick while the list is rebuilt.
                ctlModuleSelector.DataBind()

            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub


        ''' <summary>
        ''' Return to Default Page
        ''' </summary>
        ''' <param name="sender">The object that sends the event.</param>
        ''' <param name="e">The event arguments.</param>
        ''' <remarks>
        ''' </remarks>
        Protected Sub cmdReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReturn.Click
            ' NavigateURL with no arguments builds the URL of the current page in its normal view,
            ' leaving this edit control.
            Response.Redirect(NavigateURL())
        End Sub

#End Region

#Region " Private Methods "


        ''' <summary>
        ''' Fill the general Layout of the Control
        ''' </summary>
        Private Sub BindLayout()
            ' The combo is filled from the ContentActionMode enum with captions from the shared
            ' resource file, and AddWrappedModule is preselected, so the first BindData call
            ' configures the selector for that action.
            FormHelper.BindEnumListControl(Of ContentActionMode)(cboActions, SharedResourceFile)
            cboActions.SelectedValue = ContentActionMode.AddWrappedModule.ToString
        End Sub

        ''' <summary>
        ''' Binds configuration Settings
        ''' 
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Sub BindData()

            ' The selector is configured and bound first because BindEditTypes reads its
            ' SelectedModule.
            BindModuleSelector()
            BindEditTypes()

        End Sub

        ''' <summary>
        ''' Sets row visibility for the current action and, for EditWrappedModule, points the
        ''' edit-mode and localization controls at the selected wrapper; called on the first load
        ''' through BindData and again on every postback from Page_Load and from the action and
        ''' selector handlers.
        ''' </summary>
        Private Sub BindEditTypes()

            Select Case GetEnum(Of ContentActionMode)(cboActions.SelectedValue)

                Case ContentActionMode.AddWrappedModule
                    ' The edit-mode row is hidden here and shown for EditWrappedModule. The
                    ' go-to-draft row is hidden in both wrapped-module actions and shown only for
                    ' EditNewModule.
                    trEdit.Visible = False
                    goToDraft.Visible = False

                Case ContentActionMode.EditWrappedModule

                    trEdit.Visible = True
                    goToDraft.Visible = False

                    Dim mySelector As SelectedModuleEventArgs = ctlModuleSelector.SelectedModule
                    ' Controls are re-targeted only for an existing selection with a real id; with
                    ' nothing picked they keep their previous target.
                    If mySelector.ModuleType = ModuleType.Existing And mySelector.ModuleId <> -1 Then

                        ctlEditContentMode.TargetModuleId = mySelector.ModuleId
                        ctlEditContentMode.DataBind()

                        ctlLocalizationMode.SelectedModuleId = mySelector.ModuleId
                    End If

                Case ContentActionMode.EditNewModule
                    LblGotoDraft.Visible = True
                    goToDraft.Visible = True
                    chkBoxGoToDraft.Visible = True

            End Select
        End Sub

        ''' <summary>
        ''' Binds ModuleSelector ComboBox
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Sub BindModuleSelector()
            ' Each action sets the same four list flags, EnableNew and the module type:
            ' AddWrappedModule lists candidate modules while both edit actions list wrappers, and
            ' only EditNewModule switches the selector to New mode, from which cmdProcess_Click
            ' reads a page, desktop module and title.
            Select Case GetEnum(Of ContentActionMode)(cboActions.SelectedValue)
                Case ContentActionMode.AddWrappedModule
                    ctlModuleSelector.ShowCandidateModules = True
                    ctlModuleSelector.ShowModuleWrappers = False
                    ctlModuleSelector.ShowModuleWorkflows = False
                    ctlModuleSelector.ShowContentLists = False
                    ctlModuleSelector.EnableNew = False
                    ctlModuleSelector.SelectedModuleType = ModuleType.Existing

                Case ContentActionMode.EditWrappedModule
                    ctlModuleSelector.ShowCandidateModules = False
                    ctlModuleSelector.ShowModuleWrappers = True
                    ctlModuleSelector.ShowModuleWorkflows = False
                    ctlModuleSelector.ShowContentLists = False
                    ctlModuleSelector.EnableNew = False
                    ctlModuleSelector.SelectedModuleType = ModuleType.Existing

                Case ContentActionMode.EditNewModule
                    ctlModuleSelector.ShowCandidateModules = False
                    ctlModuleSelector.ShowModuleWrappers = True
                    ctlModuleSelector.ShowModuleWorkflows = False
                    ctlModuleSelector.ShowContentLists = False
                    ctlModuleSelector.EnableNew = False
                    ctlModuleSelector.SelectedModuleType = ModuleType.New
            End Select
            ' DataBind runs after the flags so the list is built with the new settings.
            ctlModuleSelector.DataBind()
        End Sub

#End Region

    End Class
End Namespace
