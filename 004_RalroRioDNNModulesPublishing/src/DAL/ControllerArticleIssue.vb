' Links issues to articles through the shared DataProvider and maps the results into
' InfoArticleIssue objects with CBO. The add, update and delete methods pass straight through to
' the provider. The five-argument AddItem and RemoveItem serve the dual-list editor: each checks
' edit permission, parses the value as an issue ID and returns a Boolean instead of throwing. The
' overloads that take a type always return False. Import turns an untyped item into a new link.
Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports DotNetNuke 
Imports DotNetNuke.Common.Utilities

Namespace DAL
    Public Class ControllerArticleIssue
        Implements IDualListController
        Implements IImportable

#Region "User Defined Functions"
        ''' <summary>
        ''' RalroRioModuleIDs is passed to the provider unchanged as a string list.
        ''' </summary>
        Public Function GetArticleIssues(ByVal RalroRioModuleIDs As String, ByVal PortalID As Integer) As List(Of InfoArticleIssue)
            Return CBO.FillCollection(Of InfoArticleIssue)(DataProvider.Instance.GetArticle_Issue_s(RalroRioModuleIDs, PortalID))
        End Function

        ''' <summary>
        ''' Looks up by article ID and still returns a list, because one article can belong to
        ''' several issues.
        ''' </summary>
        Public Function GetArticleIssuesByArticleID(ByVal ArticleID As Integer) As List(Of InfoArticleIssue)
            Return CBO.FillCollection(Of InfoArticleIssue)(DataProvider.Instance.GetArticle_Issue_(ArticleID))
        End Function

        ''' <summary>
        ''' ArticleIDs goes to the provider as a single string, and PortalID limits the results to
        ''' one portal.
        ''' </summary>
        Public Function GetArticleIssuesByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As List(Of InfoArticleIssue)
            Return CBO.FillCollection(Of InfoArticleIssue)(DataProvider.Instance.GetArticle_Issue_sByArticleIDs(ArticleIDs, PortalID))
        End Function

        ''' <summary>
        ''' The item must be an InfoArticleIssue, or CType throws. The result comes from
        ''' AddArticleIssue.
        ''' </summary>
        Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
            Return AddArticleIssue(CType(item, DAL.InfoArticleIssue))
        End Function
        Public Function AddArticleIssue(ByVal objArticle_Issue_ As DAL.InfoArticleIssue) As Integer
            ' Only ArticleID and IssueID are sent. The dual-list AddItem treats a result above
            ' zero as success.
            Return DataProvider.Instance.AddArticle_Issue_(objArticle_Issue_.ArticleID, objArticle_Issue_.IssueID)
        End Function
        Public Sub UpdateArticleIssue(ByVal objArticle_Issue_ As DAL.InfoArticleIssue)
            DataProvider.Instance.UpdateArticle_Issue_(objArticle_Issue_.ID, objArticle_Issue_.ArticleID, objArticle_Issue_.IssueID)
        End Sub
        Public Sub DeleteArticleIssue(ByVal ID As Integer)
            ' Removes one link row by its own ID. DeleteArticleIssues removes every link of an
            ' article.
            DataProvider.Instance.DeleteArticle_Issue_(ID)
        End Sub
        Public Function DeleteArticleIssueByArticleIDandIssueID(ByVal ArticleID As Integer, ByVal IssueID As Integer) As Boolean
            ' Matches on both article and issue, so the article's other issue links are kept.
            Return DataProvider.Instance.DeleteArticle_Issue_ByArticleIDANDIssueID(ArticleID, IssueID)
        End Function

        Public Sub DeleteArticleIssues(ByVal ArticleID As Integer)
            DataProvider.Instance.DeleteArticle_Issue_s(ArticleID)
        End Sub

        ''' <summary>
        ''' text is not used. A value such as "3" links issue 3 to the article. A non-numeric value,
        ''' a provider exception or a failed permission check gives False.
        ''' </summary>
        Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.AddItem
            If (Common.UserCanEditArticle(userid, portalid)) Then

                Try

                    'add item
                    Dim objArticleIssue As New InfoArticleIssue
                    objArticleIssue.ArticleID = articleid
                    objArticleIssue.IssueID = CInt(value)

                    ' A result of zero or below returns False even though nothing threw.
                    Dim i As Integer = AddArticleIssue(objArticleIssue)
                    If (i > 0) Then
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    ' Exceptions are swallowed here, so the caller sees only False.
                    Return False
                End Try

            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Always returns False, because issue links have no type.
        ''' </summary>
        Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal type As Integer) As Boolean Implements IDualListController.AddItem
            Return False
        End Function
        ''' <summary>
        ''' value is parsed as the issue ID, and the provider's Boolean is returned. Exceptions and
        ''' a failed permission check give False.
        ''' </summary>
        Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.RemoveItem
            If (Common.UserCanEditArticle(userid, portalid)) Then

                Try

                    'delete item
                    Dim IssueID As Integer = CInt(value)
                    Return DeleteArticleIssueByArticleIDandIssueID(articleid, IssueID)

                Catch ex As Exception
                    Return False
                End Try

            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Always returns False, so typed removal never deletes an issue link.
        ''' </summary>
        Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.RemoveItem
            Return False
        End Function


#End Region
    End Class
End Namespace
