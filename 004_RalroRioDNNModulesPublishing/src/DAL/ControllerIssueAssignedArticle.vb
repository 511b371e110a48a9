' Lists the article assignments of one issue within a portal by mapping the DataProvider reader
' into InfoIssueAssignedArticle objects with CBO.
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Namespace DAL
Public Class ControllerIssueAssignedArticle

    Public Function GetIssueAssignedArticlesByIssueID(ByVal IssueID As Integer, ByVal PortalID As Integer) As List(Of InfoIssueAssignedArticle)
        Return CBO.FillCollection(Of InfoIssueAssignedArticle)(DataProvider.Instance().GetIssue_Assigned_Article_(IssueID, PortalID))
    End Function

End Class
End Namespace
