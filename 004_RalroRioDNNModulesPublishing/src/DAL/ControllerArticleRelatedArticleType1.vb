' Adds and removes related-article links of type 1 for an article, in the form a dual-list control
' calls through IDualListController. The public AddItem and RemoveItem go ahead only when
' UserCanEditArticle(userid, portalid) is True. They read the list item's value as the related
' article ID and pass the pair to a private helper, which calls DataProvider with the fixed type
' 1. Any exception from parsing or from the provider is caught and returned as False instead of
' being raised.
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common

Imports RalroRio.Modules.Publishing.Base

Namespace DAL

Public Class ControllerArticleRelatedArticleType1
    Implements IDualListController

    ''' <summary>
    ''' Sends the pair with the fixed type 1; AddItem treats the provider's return as the new link
    ''' ID.
    ''' </summary>
    Private Function AddArticleRelatedArticle(ByVal objArticle_Related_ As InfoArticleRelatedArticle) As Integer

        Return DataProvider.Instance().AddArticle_RelatedArticle(objArticle_Related_.ArticleID, objArticle_Related_.RelatedArticleID, 1)

    End Function

    Private Sub DeleteArticleRelatedArticle(ByVal ID As Integer)

        DataProvider.Instance().DeleteArticle_RelatedArticle(ID)

    End Sub

    ''' <summary>
    ''' Sends type 1 with the pair and returns the provider's Boolean unchanged.
    ''' </summary>
    Private Function DeleteArticleRelatedArticleByArticleIDandRelatedArticleID(ByVal ArticleID As Integer, ByVal RelatedArticleID As Integer) As Boolean

        Return DataProvider.Instance().DeleteArticle_RelatedArticle_ByArticleIDandRelatedArticleID(ArticleID, RelatedArticleID, 1)

    End Function

    ''' <summary>
    ''' value must hold the related article ID as digits, e.g. "42" links articleid to 42, and text
    ''' is ignored. Success needs the provider to return an ID above zero, so a result of 0 or below
    ''' gives False.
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
    ''' Ignores its arguments and returns False; only the five-argument overload changes links.
    ''' </summary>
    Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.AddItem
        Return False
    End Function

    ''' <summary>
    ''' Parses value as the related article ID and returns the helper's Boolean. A non-numeric value
    ''' or a provider exception gives False.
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
    ''' Ignores its arguments and returns False, like the matching AddItem overload.
    ''' </summary>
    Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.RemoveItem
        Return False
    End Function

End Class

End Namespace
