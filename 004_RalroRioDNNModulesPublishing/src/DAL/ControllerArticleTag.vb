' Manages the links between articles and tags and keeps each tag's usage count in step with them.
' The dual-list entry points AddItem and RemoveItem check UserCanEditArticle and parse the item
' value as a TagID. They change the link row, then adjust the count through the provider, but only
' when the link change succeeded. The other methods read or write link rows through DataProvider,
' with CBO mapping rows to InfoArticleTag. Import adds a link without touching the count.
Imports System.Collections.Generic

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Imports RalroRio.Modules.Publishing.Base

Namespace DAL

Public Class ControllerArticleTag

    Implements IDualListController, IImportable

#Region "GetMethods"

    Public Function GetArticleTagsByArticleID(ByVal ArticleID As Integer) As List(Of InfoArticleTag)

        Return CBO.FillCollection(Of InfoArticleTag)(DataProvider.Instance().GetArticle_Tag_sByArticleID(ArticleID))

    End Function

    Public Function GetArticleTag(ByVal ID As Integer) As InfoArticleTag

        ' CBO.FillObject returns Nothing when no row matches the ID.
        Return CType(CBO.FillObject(DataProvider.Instance().GetArticle_Tag_(ID), GetType(InfoArticleTag)), InfoArticleTag)

    End Function

    ''' <summary>
    ''' ArticleIDs goes to the provider as one string together with PortalID, and the rows are
    ''' mapped just as for a single article.
    ''' </summary>
    Public Function GetArticleTagsByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As List(Of InfoArticleTag)

        Return CBO.FillCollection(Of InfoArticleTag)(DataProvider.Instance().GetArticle_Tag_sByArticleIDs(ArticleIDs, PortalID))

    End Function

#End Region

#Region "Business Object Methods"

    Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
        ' Calls AddArticleTag directly, so imported links do not change the tag count, unlike
        ' AddItem.
        Return AddArticleTag(CType(item, InfoArticleTag))
    End Function


    Public Function AddArticleTag(ByVal objArticle_Tag_ As InfoArticleTag) As Integer

        Return DataProvider.Instance().AddArticle_Tag_(objArticle_Tag_.ArticleID, objArticle_Tag_.TagID)

    End Function

    Public Sub UpdateTag(ByVal objArticle_Tag_ As InfoArticleTag)

        DataProvider.Instance().UpdateArticle_Tag_(objArticle_Tag_.ID, objArticle_Tag_.ArticleID, objArticle_Tag_.TagID)

    End Sub

    Public Sub DeleteArticleTag(ByVal ID As Integer)

        DataProvider.Instance().DeleteArticle_Tag_(ID)

    End Sub

    ''' <summary>
    ''' Returns the provider's Boolean; RemoveItem uses it to decide whether to decrement the count.
    ''' </summary>
    Public Function DeleteArticleTagByArticleIDAndTagID(ByVal ArticleID As Integer, ByVal TagID As Integer) As Boolean

        Return DataProvider.Instance().DeleteArticle_Tag_ByArticleIDandTagID(ArticleID, TagID)

    End Function

    Public Sub IncrementTagCount(ByVal TagID As Integer)

        DataProvider.Instance().IncrementTagCount(TagID)

    End Sub

    Public Sub DecrementTagCount(ByVal TagID As Integer)

        DataProvider.Instance().DecrementTagCount(TagID)

    End Sub

#End Region

#Region "Navigation Option Selection Data"

    ''' <summary>
    ''' Returns InfoArticleTag rows mapped by CBO, not bare integers.
    ''' </summary>
    Public Function GetArticleIDsByTagID(ByVal TagID As Integer) As List(Of InfoArticleTag)

        Return CBO.FillCollection(Of InfoArticleTag)(DataProvider.Instance().GetArticleIDsByTagID(TagID))

    End Function

#End Region

    ''' <summary>
    ''' value is the TagID as digits and text is unused. The count goes up only when the provider
    ''' returns an ID above zero, so a failed insert leaves the count unchanged.
    ''' </summary>
    Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.AddItem

        If UserCanEditArticle(userid, portalid) Then

            Try

                Dim objArticle_Tag As New InfoArticleTag
                objArticle_Tag.ArticleID = articleid
                objArticle_Tag.TagID = CType(value, Integer)

                Dim ID As Integer = AddArticleTag(objArticle_Tag)

                If ID > 0 Then
                    ' Increment Tag count

                    IncrementTagCount(objArticle_Tag.TagID)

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
    ''' Ignores its arguments and returns False; only the five-argument overload changes tags or
    ''' counts.
    ''' </summary>
    Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.AddItem
        Return False
    End Function

    Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.RemoveItem

        If UserCanEditArticle(userid, portalid) Then

            Try

                Dim TagID As Integer = CType(value, Integer)

                ' The decrement depends on a True result, so a delete that returns False leaves
                ' the count as it was.
                Dim result As Boolean = DeleteArticleTagByArticleIDAndTagID(articleid, TagID)

                If result Then

                    ' Decrement Tag count

                    DecrementTagCount(TagID)

                End If

                Return result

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
