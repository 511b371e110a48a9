' Shows the portal's desktop tabs, excluding admin and deleted tabs, as a tree for moderation,
' built recursively from parent id -1 downward. A tab that has a workflow copy keeps its place in
' the tree, but the copy's last Pages history status can switch the node's value to the copy's tab
' id and change its colour. Tabs that are the copy side of a link are left out, together with
' their children. The View button redirects to whatever tab id the selected node holds.
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Common.Utilities
Imports System.Web.UI.WebControls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Data.DataProvider
Imports Pelviza.DNN.Modules.ModuleWorkflows.Modules
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.HelperClasses
Imports Pelviza.DNN.Services


Namespace UI.Controls

    Partial Public Class PageModerateList
        Inherits WorkflowModuleBase

#Region " Private Members "

#End Region

#Region " Event Handlers "


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Page_Load runs when the control is loaded.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' The tree is bound only on first load. On postbacks it comes back from view state, so
            ' the selected node survives until cmdView_Click reads it.
            If Not IsPostBack Then
                BindTreeView()
            End If

        End Sub

        Private Sub BindTreeView()
            Dim objAddModAttList As EntityCollection(Of EntityClasses.MwAdditionalTabAttributesEntity)
            objAddModAttList = MwTabController.GetAllAdditionalTabAttributes()

            ' Parent id -1 selects the top-level tabs, and a Nothing parent node makes them roots
            ' of tvTabs.
            BindTreeNode(Me.PortalSettings.DesktopTabs, objAddModAttList, -1, Nothing)
        End Sub

        Private Sub BindTreeNode(ByVal ListTabs As ArrayList, ByVal AddModAttList As EntityCollection(Of EntityClasses.MwAdditionalTabAttributesEntity), ByVal ParentId As Integer, ByVal ParentNode As TreeNode)
            Dim objTabInfo As TabInfo
            Dim objWorkFlowControl As EntityClasses.MwLinkTabsEntity


            ' Each call scans the full DesktopTabs list, keeps the direct children of ParentId,
            ' and recurses with each kept tab's id, so the tree depth follows tab nesting.
            For Each objTabInfo In ListTabs
                If objTabInfo.ParentId = ParentId And objTabInfo.IsAdminTab = False And objTabInfo.IsDeleted = False Then
                    Dim newNode As TreeNode = New TreeNode("<font color = #5a8316>" & objTabInfo.TabName & "</font>", objTabInfo.TabID.ToString)

                    'insert link to original version
                    objWorkFlowControl = MwTabController.GetTabLink(objTabInfo.TabID)

                    ' Example: origin tab 5 linked to copy 12. If copy 12's last action is
                    ' AwaitingApproval, the node value becomes "12" with the awaiting colour.
                    ' Draft or Rejected also gives "12", with a second colour. Any other status
                    ' keeps value "5" and the default green.
                    If Not objWorkFlowControl Is Nothing AndAlso objWorkFlowControl.TabIdorigin = objTabInfo.TabID Then

                        Dim HistoInfo As HistoryInfo = HistoryController.GetLastAction(WorkflowTarget.Pages, objWorkFlowControl.TabIdcopy, -1)

                        If HistoInfo.StatusID = StatusType.AwaitingApproval Then
                            newNode.Value = objWorkFlowControl.TabIdcopy
                            newNode.Text = "<font color = #d76e40>" & objTabInfo.TabName & "</font>"
                        ElseIf HistoInfo.StatusID = StatusType.Draft Or HistoInfo.StatusID = StatusType.Rejected Then
                            newNode.Value = objWorkFlowControl.TabIdcopy
                            newNode.Text = "<font color = #2488af>" & objTabInfo.TabName & "</font>"
                        End If
                    ElseIf Not objWorkFlowControl Is Nothing AndAlso objWorkFlowControl.TabIdcopy = objTabInfo.TabID Then
                        'no access to original object
                        Continue For
                    End If

                    'if the parent node is nothing then the object will be added at the root
                    If ParentNode Is Nothing Then
                        ' Copy tabs never get here, because the ElseIf above skips them before the
                        ' recursive call, so their children are never bound either.
                        tvTabs.Nodes.Add(newNode)
                    Else
                        ParentNode.ChildNodes.Add(newNode)
                    End If

                    'Call the method itself to process the children list
                    BindTreeNode(Me.PortalSettings.DesktopTabs, AddModAttList, objTabInfo.TabID, newNode)
                End If
            Next
        End Sub


#End Region

#Region " Events Methode "

        Private Sub cmdView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdView.Click

            ' The selected value can be an original or a copy tab id. IsNumeric guards the
            ' conversion, and with no valid selection nothing happens.
            If Not tvTabs.SelectedValue Is Nothing AndAlso IsNumeric(tvTabs.SelectedValue) Then
                Dim tabid As Integer = Convert.ToInt32(tvTabs.SelectedValue)
                Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(tabid))
            End If
        End Sub


#End Region

    End Class


End Namespace
