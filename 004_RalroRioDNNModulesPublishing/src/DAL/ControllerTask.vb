' Reads tasks from the DataProvider singleton into InfoTask objects through CBO and writes
' InfoTask fields back to the provider as separate arguments. The getters differ in which of
' receiver, article, type and task ID they filter on. Each passes NotCompleteOnly through, and
' only some also take a Locale. No state is held between calls.
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Namespace DAL
Public Class ControllerTask
    Public Function GetTasksByReceiverUserID(ByVal ReceiverUserID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean, ByVal Locale As String) As List(Of InfoTask)
        Return CBO.FillCollection(Of InfoTask)(DataProvider.Instance().GetInfoTasksByReceiverUserID(ReceiverUserID, PortalID, NotCompleteOnly, Locale))
    End Function

    Public Function GetTasksByReceiverUserIDandArticleID(ByVal ReceiverUserID As Integer, ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean) As List(Of InfoTask)
        Return CBO.FillCollection(Of InfoTask)(DataProvider.Instance().GetInfoTasksByReceiverUserIDandArticleID(ReceiverUserID, ArticleID, PortalID, NotCompleteOnly))
    End Function

    ''' <summary>
    ''' OrderBy and OrderDirection reach the provider exactly as given, with no change of case,
    ''' unlike the images export, which upper-cases its direction.
    ''' </summary>
    Public Function GetTasksByArticleID(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean, ByVal OrderBy As String, ByVal OrderDirection As String) As List(Of InfoTask)
        Return CBO.FillCollection(Of InfoTask)(DataProvider.Instance().GetInfoTasksByArticleID(ArticleID, PortalID, NotCompleteOnly, OrderBy, OrderDirection))
    End Function

    Public Function GetTasksByReceiverUserIDandType(ByVal ReceiverUserID As Integer, ByVal PortalID As Integer, ByVal Type As Integer, ByVal NotCompleteOnly As Boolean) As List(Of InfoTask)
        Return CBO.FillCollection(Of InfoTask)(DataProvider.Instance().GetInfoTasksByReceiverUserIDandType(ReceiverUserID, PortalID, Type, NotCompleteOnly))
    End Function

    Public Function GetTasksByType(ByVal PortalID As Integer, ByVal Type As Integer, ByVal NotCompleteOnly As Boolean, ByVal Locale As String) As List(Of InfoTask)
        Return CBO.FillCollection(Of InfoTask)(DataProvider.Instance().GetInfoTasksByType(PortalID, Type, NotCompleteOnly, Locale))
    End Function

    ''' <summary>
    ''' Returns Nothing when the provider yields no row for these arguments.
    ''' </summary>
    Public Function GetTask(ByVal TaskID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean) As InfoTask
        Return CBO.FillObject(DataProvider.Instance().GetInfoTask_(TaskID, PortalID, NotCompleteOnly), GetType(InfoTask))
    End Function

    ''' <summary>
    ''' TaskID is not sent, and the caller gets the provider's integer result. CompleteExisting is
    ''' forwarded as its own flag, alongside the object's Complete value.
    ''' </summary>
    Public Function AddTask(ByVal objInfoTask_ As InfoTask, ByVal CompleteExisting As Boolean) As Integer
        Return DataProvider.Instance.AddInfoTask_(objInfoTask_.ArticleID, objInfoTask_.PortalID, objInfoTask_.IssueID, objInfoTask_.SenderUserID, objInfoTask_.ReceiverUserID, objInfoTask_.CreatedDate, objInfoTask_.IsHighPriority, objInfoTask_.Title, objInfoTask_.Notes, objInfoTask_.Type, objInfoTask_.Complete, CompleteExisting)
    End Function

    ''' <summary>
    ''' Every field, including Complete and CreatedDate, is sent from the object. To change one
    ''' field, load the task with GetTask first so the others keep their values.
    ''' </summary>
    Public Sub UpdateTask(ByVal objInfoTask_ As InfoTask)
        DataProvider.Instance().UpdateInfoTask_(objInfoTask_.TaskID, objInfoTask_.ArticleID, objInfoTask_.PortalID, objInfoTask_.IssueID, objInfoTask_.SenderUserID, objInfoTask_.ReceiverUserID, objInfoTask_.CreatedDate, objInfoTask_.IsHighPriority, objInfoTask_.Title, objInfoTask_.Notes, objInfoTask_.Type, objInfoTask_.Complete)
    End Sub

    ''' <summary>
    ''' All the IDs travel in one string, for example "3,8,12", together with the PortalID.
    ''' </summary>
    Public Sub CompleteAListOfTasks(ByVal PortalID As Integer, ByVal CommaSeparatedListOfTaskIDs As String)
        DataProvider.Instance().UpdateInfoTask_CompleteListOfTasks(PortalID, CommaSeparatedListOfTaskIDs)
    End Sub

    Public Sub DeleteTask(ByVal TaskID As Integer, ByVal PortalID As Integer)
        DataProvider.Instance().DeleteInfoTask_(TaskID, PortalID)
    End Sub

End Class
End Namespace
