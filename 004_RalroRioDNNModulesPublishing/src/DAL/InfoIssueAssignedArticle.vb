Imports System

Namespace DAL
''' <summary>
''' An article as assigned to an issue. Only RalroRioModuleID has an explicit default of -1. The
''' auto-properties start at 0, False or Nothing.
''' </summary>
Public Class InfoIssueAssignedArticle

    Private _RalroRioModuleID As Integer = -1

#Region "Properties"

    Public Property RalroRioModuleID() As Integer
        Get
            Return _RalroRioModuleID
        End Get
        Set(ByVal value As Integer)
            _RalroRioModuleID = value
        End Set
    End Property

    Public Property Approved() As Boolean
    Public Property ArticleID() As Integer
    Public Property Title() As String
    Public Property UserID() As Integer
    Public Property UserName() As String
    Public Property Featured() As Boolean

#End Region

End Class
End Namespace
