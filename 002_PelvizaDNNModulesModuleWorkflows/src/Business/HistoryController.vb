Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.FactoryClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.HelperClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.RelationClasses
Imports SD.LLBLGen.Pro.ORMSupportClasses

Namespace Business
    Public Module HistoryController

        ''' <summary>
        ''' Writes one row stamped with local time. A WorkflowTarget other than Modules or Themes
        ''' writes nothing and the function returns 0.
        ''' </summary>
        Public Function AddHistory(ByVal Scope As WorkflowTarget, ByVal ScopeId As Integer, ByVal Status As StatusType, ByVal UserId As Integer) As Integer
            Using cn As New DataProvider.ModuleWorkflowsAdapter
                Select Case Scope
                    Case WorkflowTarget.Modules
                        Dim history As New MwModuleHistoryEntity
                        history.ModuleID = ScopeId
                        history.StatusID = Status
                        history.UpdatedByUser = UserId
                        history.UpdatedDate = DateTime.Now
                        ' Saving with refetch enabled loads the generated HistoryId back into the
                        ' entity so it can be returned.
                        cn.SaveEntity(history, True)
                        Return history.HistoryId
                    Case WorkflowTarget.Themes
                        Dim history As New MwTabHistoryEntity
                        history.TabID = ScopeId
                        history.StatusID = Status
                        history.UpdatedByUser = UserId
                        history.UpdatedDate = DateTime.Now
                        cn.SaveEntity(history, True)
                        Return history.HistoryId
                End Select
            End Using
        End Function

        ''' <summary>
        ''' A Status of -1 means "any status". Rows are sorted by UpdatedDate descending and at most
        ''' one is fetched. For example, with Draft at 10:00 and AwaitingApproval at 11:00, no
        ''' status filter returns the 11:00 row, while Status Draft returns the 10:00 row. If
        ''' nothing matches, an empty HistoryInfo is returned rather than Nothing.
        ''' </summary>
        Public Function GetLastAction(ByVal Scope As WorkflowTarget, ByVal ScopeId As Integer, Optional ByVal Status As StatusType = CType(-1, StatusType)) As HistoryInfo
            Dim result As New HistoryInfo
            Using da As New DataProvider.ModuleWorkflowsAdapter
                Select Case Scope
                    Case WorkflowTarget.Modules
                        Dim listBM As New EntityCollection(Of MwModuleHistoryEntity)
                        Dim filter As New RelationPredicateBucket(New PredicateExpression(MwModuleHistoryFields.ModuleID = ScopeId))
                        If Status <> CType(-1, StatusType) Then
                            filter.PredicateExpression.Add(MwModuleHistoryFields.StatusID = Status)
                        End If
                        Dim sort As New SortExpression(New SortClause(MwModuleHistoryFields.UpdatedDate, Nothing, SortOperator.Descending))
                        ' The 1 limits the fetch to a single row, the newest given the sort.
                        da.FetchEntityCollection(listBM, filter, 1, sort)
                        If listBM.Count > 0 Then
                            Dim history As MwModuleHistoryEntity = listBM(0)
                            result.HistoryId = history.HistoryId
                            result.UpdatedDate = history.UpdatedDate
                            result.UserID = history.UpdatedByUser
                            result.StatusID = CType(history.StatusID, StatusType)
                        End If
                    Case WorkflowTarget.Themes
                        Dim listBM As New EntityCollection(Of MwTabHistoryEntity)
                        Dim filter As New RelationPredicateBucket(New PredicateExpression(MwTabHistoryFields.TabID = ScopeId))
                        If Status <> CType(-1, StatusType) Then
                            filter.PredicateExpression.Add(MwTabHistoryFields.StatusID = Status)
                        End If
                        Dim sort As New SortExpression(New SortClause(MwTabHistoryFields.UpdatedDate, Nothing, SortOperator.Descending))
                        da.FetchEntityCollection(listBM, filter, 1, sort)
                        If listBM.Count > 0 Then
                            Dim history As MwTabHistoryEntity = listBM(0)
                            result.HistoryId = history.HistoryId
                            result.UpdatedDate = history.UpdatedDate
                            result.UserID = history.UpdatedByUser
                            result.StatusID = CType(history.StatusID, StatusType)
                        End If
                End Select
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Any target other than Modules deletes tab history. The rows are deleted directly in the
        ''' database without being loaded first.
        ''' </summary>
        Public Sub DeleteHistory(ByVal Scope As WorkflowTarget, ByVal ScopeId As Integer)
            Using cn As New ModuleWorkflowsAdapter
                If Scope = WorkflowTarget.Modules Then
                    cn.DeleteEntitiesDirectly(EntityType.MwModuleHistoryEntity.ToString, New RelationPredicateBucket(New PredicateExpression(MwModuleHistoryFields.ModuleID = ScopeId)))
                Else
                    cn.DeleteEntitiesDirectly(EntityType.MwTabHistoryEntity.ToString, New RelationPredicateBucket(New PredicateExpression(MwTabHistoryFields.TabID = ScopeId)))
                End If
            End Using
        End Sub

    End Module
End Namespace
