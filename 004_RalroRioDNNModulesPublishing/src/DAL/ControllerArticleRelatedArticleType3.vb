' Adds and removes type 3 article relations for a dual-list control, and widens each change to the
' articles already related to either side. AddItem and RemoveItem check UserCanEditArticle, parse
' the item value as the related article ID and call private helpers. Those helpers first read
' existing relations through
' ControllerArticleRelatedArticle.GetAllArticleRelatedArticlesByArticleID with
' RelatedArticleTypes.AdHoc. They then write or delete type 3 rows through DataProvider, one
' provider call per pair. The public methods catch exceptions and report them as False.
Imports System.Collections.Generic

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common

Imports RalroRio.Modules.Publishing.Base

Namespace DAL

Public Class ControllerArticleRelatedArticleType3
    Implements IDualListController

    ''' <summary>
    ''' With A = ArticleID and R = RelatedArticleID, this links each sibling of A to R, links A to
    ''' each sibling of R, links every sibling of A to every sibling of R, and finally links A to R.
    ''' Example: A=10 with sibling 11 and R=20 with sibling 21 writes (11,20), (10,21), (11,21),
    ''' then (10,20), each in that single direction. Only the final insert's result is returned, so
    ''' AddItem's success test ignores the sibling inserts.
    ''' </summary>
    Private Function AddArticleRelatedArticle(ByVal objArticle_Related_ As InfoArticleRelatedArticle) As Integer

        Dim ArticleID As Integer = objArticle_Related_.ArticleID
        Dim RelatedArticleID As Integer = objArticle_Related_.RelatedArticleID

        ' Get the existing list of Sibling Articles for this article

        Dim objController_ArticleRelatedArticle As New ControllerArticleRelatedArticle()

        ' Both lists are read before any insert, so rows written below never feed back into these
        ' loops.
        Dim existingSiblingArticleIDs As List(Of InfoArticleRelatedArticle) = objController_ArticleRelatedArticle.GetAllArticleRelatedArticlesByArticleID(ArticleID, Common.RelatedArticleTypes.AdHoc)
        Dim existingSiblingArticleIDs_for_InputArticle As List(Of InfoArticleRelatedArticle) = objController_ArticleRelatedArticle.GetAllArticleRelatedArticlesByArticleID(RelatedArticleID, Common.RelatedArticleTypes.AdHoc)

        For Each sibling As InfoArticleRelatedArticle In existingSiblingArticleIDs

            ' Skips a sibling that is R itself, so R is not linked to itself.
            If Not sibling.RelatedArticleID = RelatedArticleID Then

                ' Insert the article as related article into all siblings of this article
                DataProvider.Instance().AddArticle_RelatedArticle(sibling.RelatedArticleID, RelatedArticleID, 3)

            End If

        Next

        For Each sibling As InfoArticleRelatedArticle In existingSiblingArticleIDs_for_InputArticle

            ' Skips A where it appears among R's siblings, so A is not linked to itself.
            If Not ArticleID = sibling.RelatedArticleID Then

                ' Insert the existing sibling related article into the article
                DataProvider.Instance().AddArticle_RelatedArticle(ArticleID, sibling.RelatedArticleID, 3)

            End If

        Next

        For Each sibling1 As InfoArticleRelatedArticle In existingSiblingArticleIDs

            For Each sibling2 As InfoArticleRelatedArticle In existingSiblingArticleIDs_for_InputArticle

                ' Equal IDs are skipped so no article is linked to itself.
                If Not sibling1.RelatedArticleID = sibling2.RelatedArticleID Then

                    DataProvider.Instance().AddArticle_RelatedArticle(sibling1.RelatedArticleID, sibling2.RelatedArticleID, 3)

                End If

            Next

        Next

        ' Insert the specific sibling relationship between the input articles.

        Return DataProvider.Instance().AddArticle_RelatedArticle(ArticleID, RelatedArticleID, 3)

    End Function

    Private Sub DeleteArticleRelatedArticle(ByVal ID As Integer)

        DataProvider.Instance().DeleteArticle_RelatedArticle(ID)

    End Sub

    ''' <summary>
    ''' For each sibling S of A, found by the AdHoc lookup, this deletes the type 3 row (S, R). It
    ''' then deletes (A, R) and returns only that last result. Example: A=10 with siblings 11 and
    ''' 20, removing R=20, deletes (11,20), (20,20), then (10,20).
    ''' </summary>
    Private Function DeleteArticleRelatedArticleByArticleIDandRelatedArticleID(ByVal ArticleID As Integer, ByVal RelatedArticleID As Integer) As Boolean

        ' Get the existing list of Sibling Articles for this article

        Dim objController_ArticleRelatedArticle As New ControllerArticleRelatedArticle()

        Dim existingSiblingArticleIDs As List(Of InfoArticleRelatedArticle) = objController_ArticleRelatedArticle.GetAllArticleRelatedArticlesByArticleID(ArticleID, Common.RelatedArticleTypes.AdHoc)

        For Each sibling1 As InfoArticleRelatedArticle In existingSiblingArticleIDs

            DataProvider.Instance().DeleteArticle_RelatedArticle_ByArticleIDandRelatedArticleID(sibling1.RelatedArticleID, RelatedArticleID, 3)

        Next

        Return DataProvider.Instance().DeleteArticle_RelatedArticle_ByArticleIDandRelatedArticleID(ArticleID, RelatedArticleID, 3)

    End Function

    ''' <summary>
    ''' value is the related article ID as digits. Success needs a positive ID from the final A-to-R
    ''' insert.
    ''' </summary>
    Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.AddItem

        If UserCanEditArticle(userid, portalid) Then

            Try

                Dim objArticle_Related As New InfoArticleRelatedArticle
                objArticle_Related.ArticleID = articleid
                objArticle_Related.RelatedArticleID = CType(value, Integer)

                Dim ID As Integer = AddArticleRelatedArticle(objArticle_Related)

                If ID > 0 Then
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
    ''' Ignores its arguments and returns False; only the five-argument overload runs the sibling
    ''' logic.
    ''' </summary>
    Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.AddItem
        Return False
    End Function

    ''' <summary>
    ''' Returns the result of the direct A-to-R delete. A parsing error or any exception from the
    ''' sibling deletes becomes False.
    ''' </summary>
    Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.RemoveItem

        If UserCanEditArticle(userid, portalid) Then

            Try

                Dim RelatedArticleID As Integer = CType(value, Integer)

                Return DeleteArticleRelatedArticleByArticleIDandRelatedArticleID(articleid, RelatedArticleID)

            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns False without using its arguments.
    ''' </summary>
    Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.RemoveItem
        Return False
    End Function

End Class

End Namespace
