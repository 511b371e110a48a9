' Links authors to articles through the shared DataProvider. Reads come back as provider results
' that CBO maps into InfoArticleAuthor objects, and add, update and delete requests go straight
' through to the provider. The IDualListController members serve a two-list editor: each working
' one checks Common.UserCanEditArticle, parses the item value as an author ID and reports the
' outcome as a Boolean instead of throwing. Type separates kinds of author link. Removal needs the
' six-argument RemoveItem, because the five-argument one always returns False.
Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports DotNetNuke 
Imports DotNetNuke.Common.Utilities

Namespace DAL
    Public Class ControllerArticleAuthor
        Implements IDualListController
        Implements IImportable

#Region "User Defined Functions"
        Public Function GetArticleAuthorsByArticleID(ByVal ArticleID As Integer) As List(Of InfoArticleAuthor)
            Return CBO.FillCollection(Of InfoArticleAuthor)(DataProvider.Instance.GetArticle_Author_sByArticleID(ArticleID))
        End Function
        Public Function GetArticleAuthorsByArticleIDandType(ByVal ArticleID As Integer, ByVal Type As Integer, ByVal PortalID As Integer) As List(Of InfoArticleAuthor)
            Return CBO.FillCollection(Of InfoArticleAuthor)(DataProvider.Instance.GetArticle_Author_sByArticleIDandType(ArticleID, Type, PortalID))
        End Function
        Public Function GetArticleAuthor(ByVal ID As Integer) As InfoArticleAuthor
            ' CBO.FillObject gives Nothing when the provider returns no row, so callers must check
            ' the result before using it.
            Return CType(CBO.FillObject(DataProvider.Instance.GetArticle_Author_(ID), GetType(InfoArticleAuthor)), InfoArticleAuthor)
        End Function
        ''' <summary>
        ''' ArticleIDs is handed to the provider unchanged as one string, so its list format is
        ''' whatever the provider expects.
        ''' </summary>
        Public Function GetArticleAuthorsByArticleIDsandType(ByVal ArticleIDs As String, ByVal Type As Integer, ByVal PortalID As Integer) As List(Of InfoArticleAuthor)
            Return CBO.FillCollection(Of InfoArticleAuthor)(DataProvider.Instance.GetArticle_Author_sByArticleIDsandType(ArticleIDs, Type, PortalID))
        End Function

        ''' <summary>
        ''' The item must be an InfoArticleAuthor, or CType throws InvalidCastException. The return
        ''' value is the provider's result from AddArticleAuthor.
        ''' </summary>
        Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
            Return AddArticleAuthor(CType(item, DAL.InfoArticleAuthor))
        End Function

        ''' <summary>
        ''' Only ArticleID, AuthorID and Type are sent, and any ID already on the object is ignored.
        ''' The AddItem overloads treat a result above zero as success.
        ''' </summary>
        Public Function AddArticleAuthor(ByVal objArticle_Author_ As DAL.InfoArticleAuthor) As Integer
            Return DataProvider.Instance.AddArticle_Author_(objArticle_Author_.ArticleID, objArticle_Author_.AuthorID, objArticle_Author_.Type)
        End Function
        Public Sub UpdateArticleAuthor(ByVal objArticle_Author_ As DAL.InfoArticleAuthor)
            ' The row is chosen by ID, and all three link fields are overwritten with the object's
            ' values.
            DataProvider.Instance.UpdateArticle_Author_(objArticle_Author_.ID, objArticle_Author_.ArticleID, objArticle_Author_.AuthorID, objArticle_Author_.Type)
        End Sub
        Public Sub Upgrade_RalroRioModuleID(ByVal RalroRioModuleID As Integer, ByVal portalID As Integer)
            DataProvider.Instance.Upgrade_RalroRioModuleID(RalroRioModuleID, portalID)
        End Sub
        Public Sub DeleteArticleAuthor(ByVal ID As Integer)
            DataProvider.Instance.DeleteArticle_Author_(ID)
        End Sub
        Public Sub DeleteArticlesofUniversalAuthor(ByVal AuthorID As Integer)
            DataProvider.Instance.DeleteArticlesofUniversalAuthor_(AuthorID)
        End Sub
        ''' <summary>
        ''' The link must match the article, the author and the Type, so the same author under
        ''' another Type is left in place.
        ''' </summary>
        Public Function DeleteArticleAuthorByArticleIDandAuthorID(ByVal ArticleID As Integer, ByVal AuthorID As Integer, ByVal Type As Integer) As Boolean
            Return DataProvider.Instance.DeleteArticle_Author_ByArticleIDandAuthorID(ArticleID, AuthorID, Type)
        End Function

        ''' <summary>
        ''' text is not used. For example, value "12", articleid 5 and Type 2 ask the provider for
        ''' the link (5, 12, 2), and any positive result returns True.
        ''' </summary>
        Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.AddItem
            ' The permission check uses only the user and the portal, not the article ID.
            If (Common.UserCanEditArticle(userid, portalid)) Then

                Try

                    'add item
                    Dim objArticleAuthor As New InfoArticleAuthor
                    objArticleAuthor.ArticleID = articleid
                    ' A non-numeric value makes CInt throw, and the Catch below turns that into
                    ' False.
                    objArticleAuthor.AuthorID = CInt(value)
                    objArticleAuthor.Type = Type

                    ' A result of zero or below counts as failure even though no exception was
                    ' raised.
                    Dim i As Integer = AddArticleAuthor(objArticleAuthor)
                    If (i > 0) Then
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    ' Any exception, from parsing or from the provider, becomes False and is not
                    ' recorded.
                    Return False
                End Try

            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Same as the Type overload, except that Type is never set on the new link object.
        ''' </summary>
        Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.AddItem
            If (Common.UserCanEditArticle(userid, portalid)) Then

                Try

                    'add item
                    Dim objArticleAuthor As New InfoArticleAuthor
                    objArticleAuthor.ArticleID = articleid
                    objArticleAuthor.AuthorID = CInt(value)

                    Dim i As Integer = AddArticleAuthor(objArticleAuthor)
                    If (i > 0) Then
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    Return False
                End Try

            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Always returns False and touches no data, so a dual-list removal without a Type never
        ''' deletes an author.
        ''' </summary>
        Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.RemoveItem
            Return False
        End Function
        ''' <summary>
        ''' value is parsed as the author ID, and the provider's Boolean is returned unchanged. A
        ''' parse or provider exception, or a failed permission check, gives False.
        ''' </summary>
        Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.RemoveItem
            If (Common.UserCanEditArticle(userid, portalid)) Then

                Try

                    'delete item
                    Dim AuthorID As Integer = CInt(value)
                    Return DeleteArticleAuthorByArticleIDandAuthorID(articleid, AuthorID, Type)

                Catch ex As Exception
                    Return False
                End Try

            Else
                Return False
            End If
        End Function
#End Region


    End Class
End Namespace
