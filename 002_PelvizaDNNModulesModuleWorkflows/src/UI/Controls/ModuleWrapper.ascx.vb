' Hosts another module inside a workflow wrapper. During Init and Load it finds the content item
' that the request addresses for this module and copies that item's category, title, description
' and keywords into the page metadata. On postbacks it escapes configured control properties
' through the workflow's postback filters. At render time the output can be buffered and passed
' through token replacement. ModuleActions merges the wrapped (slave) module's actions with
' workflow actions for related contents, content metadata and unwrapping, and registers
' ModuleAction_Click with the parent skin to handle the unwrap action.
Imports System.Web.UI.WebControls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers
Imports System.Web.UI
Imports Pelviza.DNN.Modules.ModuleWorkflows.Data

Imports DotNetNuke.Common.Utilities
Imports Pelviza.DNN.Modules.ModuleWorkflows.Modules
Imports Pelviza.DNN.Services
Imports System.IO
Imports DotNetNuke.Framework
Imports Pelviza.DNN.Security.Trial
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security

Namespace UI.Controls

    Partial Public Class ModuleWrapper
        Inherits ContentModuleBase
        Implements DotNetNuke.Entities.Modules.IActionable


#Region " Private members "


        ''' <summary>
        ''' Runs at Init, before Load, so the category is already in DnnContext metadata when Load
        ''' runs. The category is set only for a positive content id that has at least one category,
        ''' and the first category in the returned list is used.
        ''' </summary>
        Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

            Dim objContentController As New ContentController
            Dim contentId As Integer = objContentController.GetContentId(Me.ModuleId, Me.Request)
            If contentId > 0 Then
                Dim oCats As List(Of CategoryInfo) = objContentController.GetContentCategories(Me.ModuleId, contentId)
                If oCats.Count > 0 Then
                    DnnContext.Current.MetaData.Category = oCats(0).Name
                End If
            End If

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Page_Load runs when the control is loaded.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' When IsVisible is false, none of the work below runs: no metadata, no postback
            ' filtering and no token help.
            If Me.IsVisible Then

                'module was not initialized for visitor. cheking if not first start.
                Dim FlowModuleInfo As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.ModuleId)
                ' Without a module flow, the NoContent page message is shown, and the control is
                ' hidden unless the Edit check on Me(...) passes.
                If FlowModuleInfo IsNot Nothing Then
                    Dim items As IModuleController
                    items = FlowModuleInfo.GetModuleController(FlowModuleInfo.GetMainItemType)

                    Dim objContentController As New ContentController
                    Dim contentId As Integer = objContentController.GetContentId(Me.ModuleId, Me.Request)
                    ' A content id of -1 hides the footer. Any other id, including 0, takes the
                    ' content branch, whereas Page_Init only acts on ids above 0.
                    If contentId <> -1 Then
                        Dim objTrialController As TrialController = TrialController.Instance(New TrialProvider)
                        ' LimitView runs before the item is fetched, on every request with a
                        ' content id, whether or not GetContent then returns an item.
                        objTrialController.LimitView(Me)
                        Dim objItem As ContentInfo = objContentController.GetContent(Me.ModuleId, contentId)
                        If objItem IsNot Nothing Then
                            'Nasty unclean code to modify page block content of Destkop modules
                            If Not String.IsNullOrEmpty(objItem.MetaData.Title) Then
                                ' The cast to CDefault throws if the hosting page is of another
                                ' type. Title and description replace the page values, but
                                ' keywords are appended after a comma: page keywords "a,b" plus
                                ' item keywords "c" give "a,b,c".
                                CType(Me.Page, CDefault).Title = objItem.MetaData.Title
                            End If
                            If Not String.IsNullOrEmpty(objItem.MetaData.Description) Then
                                CType(Me.Page, CDefault).Description = objItem.MetaData.Description
                            End If
                            If Not String.IsNullOrEmpty(objItem.MetaData.KeyWords) Then
                                CType(Me.Page, CDefault).KeyWords &= "," & objItem.MetaData.KeyWords
                            End If

                        End If

                    Else
                        'There's no content available
                        Me.ctlWrapperFooter.Visible = False
                    End If

                    ' Escaping happens only on postbacks and during Load, so it rewrites control
                    ' values after posted data has been loaded into them and before postback event
                    ' handlers read them.
                    If Me.IsPostBack Then
                        FilterPostedData()
                    End If

                    ' Token help is added under the same ApplyTokenReplace setting that Render
                    ' checks before replacing tokens.
                    If WrapperSettings.ApplyTokenReplace Then
                        AdvancedTokenReplace.InsertTokenHelp(Me)
                    End If

                Else
                    DotNetNuke.UI.Skins.Skin.AddPageMessage(Me.Page, "", DotNetNuke.Services.Localization.Localization.GetString("NoContent.Text", Me.LocalResourceFile), "")
                    If Not Me(WorkFlowPermission.Edit) Then
                        Me.Visible = False
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' When tokens apply in view mode, the whole control renders into a StringWriter first, so
        ''' ReplaceAllTokens sees the complete HTML before anything reaches the response. Otherwise
        ''' the base render writes straight to output.
        ''' </summary>
        Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
            If IsVisible AndAlso WrapperSettings.ApplyTokenReplace AndAlso Me.IsViewMode Then
                Dim sb As New StringWriter()
                Dim htmlwriter As New HtmlTextWriter(sb)
                MyBase.Render(htmlwriter)
                Dim renderedHTML As String = sb.ToString()

                Dim newHTML As String = AdvancedTokenReplace.ReplaceAllTokens(renderedHTML)
                output.Write(newHTML)
            Else
                MyBase.Render(output)
            End If

        End Sub

        ''' <summary>
        ''' Receives action events routed through the parent skin. Only the UnwrapModule.Action
        ''' command is handled, and any other command name does nothing.
        ''' </summary>
        Public Sub ModuleAction_Click(ByVal sender As Object, ByVal e As DotNetNuke.Entities.Modules.Actions.ActionEventArgs)

            If e.Action.CommandName = "UnwrapModule.Action" Then
                'remove wrapper perm
                Data.DataProvider.Instance().SwapModuleDefinition(Me.ModuleId, WrapperSettings.ModuleDefId)
                WorkFlowPermissions.RemoveModuleWrappedPermission(Me.TabId, Me.ModuleId)
                MwModuleController.DeleteAdditionalModuleAttributes(Me.ModuleId)
                DotNetNuke.Common.Utilities.DataCache.ClearModuleCache(Me.TabId)
                DotNetNuke.Common.Utilities.DataCache.ClearModulePermissionsCache(Me.TabId)
                Me.Response.Redirect(DotNetNuke.Common.Globals.NavigateURL)

                'restart current page which is module management page
            End If
        End Sub

#End Region

#Region " Optional Interfaces "

        ''' <summary>
        ''' The collection is rebuilt on every read. Every action, including those copied from the
        ''' slave, gets an id from GetNextActionID, so slave ids are not reused.
        ''' </summary>
        Public ReadOnly Property ModuleActions() As DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
            Get
                Dim Actions As New DotNetNuke.Entities.Modules.Actions.ModuleActionCollection

                If Me.IsVisible Then

                    ' Slave actions are copied only when the slave implements IActionable. Each
                    ' one is re-added field by field with a fresh id.
                    If Me.SlaveModuleBase IsNot Nothing AndAlso (TypeOf Me.SlaveModuleBase Is DotNetNuke.Entities.Modules.IActionable) Then
                        For Each objAction As DotNetNuke.Entities.Modules.Actions.ModuleAction In CType(Me.SlaveModuleBase, DotNetNuke.Entities.Modules.IActionable).ModuleActions
                            Actions.Add(Me.GetNextActionID(), objAction.Title, objAction.CommandName, objAction.CommandArgument _
                             , objAction.Icon, objAction.Url, objAction.UseActionEvent, objAction.Secure, objAction.Visible, objAction.NewWindow)
                        Next
                    End If

                    If Me(WorkFlowPermission.Submit) Then
                        Dim flow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.ModuleId)
                        If flow IsNot Nothing Then
                            Dim items As IModuleController
                            items = flow.GetModuleController(flow.GetMainItemType)
                            ' If the request carries the main item type's edit query-string
                            ' parameter, its value becomes RelatedContentId, and mid and
                            ' RelatedMid both get this module's id. For module 7 and parameter
                            ' value 42 the extra string is
                            ' "&mid=7&RelatedMid=7&RelatedContentId=42". Without that parameter,
                            ' the plain EditUrl for EditRelatedContents is used.
                            If Me.Request.Params(items.GetEditQueryString) IsNot Nothing Then
                                Actions.Add( _
                                    Me.GetNextActionID(), _
                                    DotNetNuke.Services.Localization.Localization.GetString("EditRelatedContents.Action", Me.SharedResourceFile), "EditRelatedContents.Action", "", "", _
                                    DotNetNuke.Common.Globals.NavigateURL("EditRelatedContents", New String() {String.Concat("&mid=", CStr(Me.ModuleId), "&RelatedMid=", CStr(Me.ModuleId), "&RelatedContentId=", Me.Request.Params(items.GetEditQueryString()))}), _
                                    "", False, DotNetNuke.Security.SecurityAccessLevel.View, True, True)
                            Else
                                Actions.Add( _
                                Me.GetNextActionID(), _
                                DotNetNuke.Services.Localization.Localization.GetString("EditRelatedContents.Action", Me.SharedResourceFile), "EditRelatedContents.Action", "", "", _
                                Me.EditUrl("EditRelatedContents"), _
                                "", False, DotNetNuke.Security.SecurityAccessLevel.View, True, True)
                            End If

                        End If


                    End If

                    ' The unwrap action is offered only when the Edit check passes and the last
                    ' workflow action is Published. Because it has an empty URL and UseActionEvent
                    ' set to True, its click reaches ModuleAction_Click through the handler
                    ' registered with the skin just before.
                    If Me(WorkFlowPermission.Edit) AndAlso LastAction.StatusID = StatusType.Published Then
                        Dim ctrlSkin As DotNetNuke.UI.Skins.Skin
                        ctrlSkin = DotNetNuke.UI.Skins.Skin.GetParentSkin(Me)
                        ctrlSkin.RegisterModuleActionEvent(Me.ModuleId, AddressOf ModuleAction_Click)

                        Dim unWrapAction As New DotNetNuke.Entities.Modules.Actions.ModuleAction( _
                        Me.GetNextActionID(), _
                        DotNetNuke.Services.Localization.Localization.GetString("UnwrapModule.Action", Me.SharedResourceFile), "UnwrapModule.Action", "", "", _
                        "", _
                        "", True, DotNetNuke.Security.SecurityAccessLevel.Edit, True, False)
                        Actions.Add(unWrapAction)
                    End If
                End If


                ' This block sits outside the IsVisible check, so the metadata action can appear
                ' even for a hidden wrapper. It is added only when the main item controller
                ' returns an item for the request's content id.
                If Me(WorkFlowPermission.Edit) Then
                    Dim objContentController As New ContentController
                    Dim contentId As Integer = objContentController.GetContentId(Me.ModuleId, Me.Request)
                    Dim objFlowModuleInfo As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.ModuleId)
                    If objFlowModuleInfo IsNot Nothing Then
                        Dim objItems As IModuleController
                        objItems = objFlowModuleInfo.GetModuleController(objFlowModuleInfo.GetMainItemType)

                        If objItems.GetItem(Me.ModuleId, contentId) IsNot Nothing Then
                            Actions.Add( _
                            Me.GetNextActionID(), _
                            DotNetNuke.Services.Localization.Localization.GetString("EditContentMetaDatas.Action", Me.SharedResourceFile), "EditContent.Action", "", "", _
                            Me.EditUrl("MWItemId", CStr(contentId), "EditContentMetaDatas"), _
                            "", False, DotNetNuke.Security.SecurityAccessLevel.Edit, True, False)
                        End If

                    End If
                End If

                Return Actions
            End Get
        End Property


#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' The layout name raised by the workflow control becomes the CSS class of the wrapper
        ''' element.
        ''' </summary>
        Private Sub ctlWorkFlowControl_ChangeContentLAyout(ByVal Layout As String) Handles ctlWorkFlowControl.ChangeContentLayout
            Me.WrapperControlWrapper.Attributes.Item("Class") = Layout
        End Sub

        ''' <summary>
        ''' Applies each postback filter that has transforms to controls of the wrapped module,
        ''' matched by the friendly name of the module definition in WrapperSettings. Within each
        ''' filter, only the first module entry with that name is processed.
        ''' </summary>
        Private Sub FilterPostedData()
            Dim currentModuleDef As DotNetNuke.Entities.Modules.Definitions.ModuleDefinitionInfo = NukeHelper.ModuleDefinitionController.GetModuleDefinition(Me.WrapperSettings.ModuleDefId)
            For Each filterInfo As Pelviza.DNN.Services.Filtering.FilterInfo In Me.WorkflowSettings.FilteringSettings.PostBackFilters
                If filterInfo.Expression.TransformList.Count > 0 Then
                    Dim stringEscaper As New Pelviza.DNN.Services.Filtering.StringEscaper(filterInfo.Expression)
                    Dim currentModuleFound As Boolean = False
                    For Each FilterModuleInfo As Pelviza.DNN.Services.Filtering.FilterModuleInfo In filterInfo.Modules
                        If Not currentModuleFound Then
                            If FilterModuleInfo.FriendlyName = currentModuleDef.FriendlyName Then
                                currentModuleFound = True
                                For Each FilterKeyInfo As Pelviza.DNN.Services.Filtering.FilterKeyInfo In FilterModuleInfo.Keys
                                    ' AndAlso binds tighter than OrElse. A key therefore matches
                                    ' when it equals the request's ctl parameter, or when it is
                                    ' empty and the request has no ctl parameter.
                                    If Me.Request.Params("ctl") Is Nothing AndAlso String.IsNullOrEmpty(FilterKeyInfo.Key) OrElse FilterKeyInfo.Key = Me.Request.Params("ctl") Then
                                        For Each filterControlInfo As Pelviza.DNN.Services.Filtering.FilterControlInfo In FilterKeyInfo.WebControls
                                            ' Controls are found by id from the Page. An id that
                                            ' is not found is skipped, but a found control lacking
                                            ' the named property throws.
                                            Dim webControl As Control = Me.Page.FindControl(filterControlInfo.ControlId)
                                            If webControl IsNot Nothing Then
                                                Dim webProperty As System.Reflection.PropertyInfo = webControl.GetType().GetProperty(filterControlInfo.PropertyName)
                                                If webProperty Is Nothing Then
                                                    Throw New Exception(String.Format("Control {0} does not any property named {1}", filterControlInfo.ControlId, filterControlInfo.PropertyName))
                                                End If
                                                ' The property is read by reflection, turned into a
                                                ' string, escaped with the filter's expression and
                                                ' written back as a String, so the property must
                                                ' accept a String value.
                                                Dim strValue As String = webProperty.GetValue(webControl, Nothing).ToString()
                                                strValue = stringEscaper.EscapeString(strValue)
                                                webProperty.SetValue(webControl, strValue, Nothing)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            Next
        End Sub


#End Region

    End Class
End Namespace
