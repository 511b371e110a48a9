' Auto-property record of a task sent from one user to another, linked to a portal, an article and
' an issue, with priority, type, notes and a completion flag. The second group adds article, issue
' and user-name values next to the task's own IDs so they travel with it.
Imports System
Imports System.Web
Imports DotNetNuke.Common.Utilities

Namespace DAL
Public Class InfoTask

    Public Property TaskID() As Integer
    Public Property PortalID() As Integer
    Public Property ArticleID() As Integer
    Public Property IssueID() As Integer
    Public Property SenderUserID() As Integer
    Public Property ReceiverUserID() As Integer
    Public Property CreatedDate() As DateTime
    Public Property IsHighPriority() As Boolean
    Public Property Title() As String
    Public Property Notes() As String
    Public Property Type() As Integer
    Public Property Complete() As Boolean

#Region "Extra Properties"
    Public Property ArticleTitle() As String
    Public Property SenderUsername() As String
    Public Property ReceiverUsername() As String
    Public Property ArticlePublishDate() As DateTime
    Public Property ArticleActiveIssueRequired() As Boolean
    Public Property ArticleIssueDate() As DateTime
    Public Property ArticleIssueName() As String
#End Region

End Class
End Namespace
