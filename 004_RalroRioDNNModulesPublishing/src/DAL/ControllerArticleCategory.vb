' Links categories to articles through the shared DataProvider and maps the results with CBO. Add
' and delete pass an AssignUpDownTree flag to the provider. The dual-list members take this flag
' from Common.ArticleCategoryAssignTree, while Import always passes False. Only the five-argument
' AddItem and RemoveItem do any work: each checks edit permission, parses the value as a category
' ID and returns a Boolean. Both overloads that take Type return False.
Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports DotNetNuke 
Imports DotNetNuke.Common.Utilities

Namespace DAL
    Public Class ControllerArticleCategory
        Implements IDualListController
        Implements IImportable

#Region "User Defined Functions"
        ''' <summary>
        ''' Sends the article ID string and CategoryType to the provider's table-of-contents query,
        ''' so only categories of that type are expected back.
        ''' </summary>
        Public Function GetArticleCategoriesForTOC(ByVal ArticleIDs As String, ByVal CategoryType As Integer) As List(Of InfoArticleCategory)
            Return CBO.FillCollection(Of InfoArticleCategory)(DataProvider.Instance.GetAllForArticleTableOfContents(ArticleIDs, CategoryType))
        End Function
        Public Function GetArticleCategoriesByArticleID(ByVal ArticleID As Integer) As List(Of InfoArticleCategory)
            Return CBO.FillCollection(Of InfoArticleCategory)(DataProvider.Instance.GetArticle_Category_s(ArticleID))
        End Function
        Public Function GetArticleCategory(ByVal ID As Integer) As InfoArticleCategory
            Return CType(CBO.FillObject(DataProvider.Instance.GetArticle_Category_(ID), GetType(InfoArticleCategory)), InfoArticleCategory)
        End Function
        ''' <summary>
        ''' Takes no filter, so the result covers every assigned link the provider returns.
        ''' </summary>
        Public Function GetArticleCategoriesAssigned() As List(Of InfoArticleCategory)
            Return CBO.FillCollection(Of InfoArticleCategory)(DataProvider.Instance.GetArticle_Categories_Assigned)
        End Function

        Public Function GetArticleCategoriesByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As List(Of InfoArticleCategory)
            Return CBO.FillCollection(Of InfoArticleCategory)(DataProvider.Instance.GetArticle_Category_sByArticleIDs(ArticleIDs, PortalID))
        End Function
        ''' <summary>
        ''' The item must be an InfoArticleCategory, or CType throws. False is always passed as
        ''' AssignUpDownTree, so imports never use the portal-wide tree setting.
        ''' </summary>
        Public Function Import(ByVal objArticle_Category_ As Object) As Integer Implements IImportable.Import
            Return AddArticleCategory(CType(objArticle_Category_, DAL.InfoArticleCategory), False)
        End Function
        ''' <summary>
        ''' AssignUpDownTree is only forwarded, and the provider decides its effect. The dual-list
        ''' AddItem treats a result above zero as success.
        ''' </summary>
        Public Function AddArticleCategory(ByVal objArticle_Category_ As DAL.InfoArticleCategory, ByVal AssignUpDownTree As Boolean) As Integer
            Return DataProvider.Instance.AddArticle_Category_(objArticle_Category_.ArticleID, objArticle_Category_.CategoryID, AssignUpDownTree)
        End Function
        Public Sub UpdateArticleCategory(ByVal objArticle_Category_ As DAL.InfoArticleCategory)
            ' Update takes no tree flag, so changing a link here does not apply the tree handling
            ' used on add and delete.
            DataProvider.Instance.UpdateArticle_Category_(objArticle_Category_.ID, objArticle_Category_.ArticleID, objArticle_Category_.CategoryID)
        End Sub
        Public Function DeleteArticleCategoryByArticleAndCategoryIDs(ByVal ArticleID As Integer, ByVal CategoryID As Integer, ByVal AssignUpDownTree As Boolean) As Boolean
            Return DataProvider.Instance.DeleteArticle_Category_ByArticleAndCategoryIDs(ArticleID, CategoryID, AssignUpDownTree)
        End Function

        ''' <summary>
        ''' text is not used. A value such as "7" adds category 7 to the article. A non-numeric
        ''' value, a provider exception or a failed permission check returns False.
        ''' </summary>
        Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.AddItem
            If (Common.UserCanEditArticle(userid, portalid)) Then

                Try

                    'add item
                    Dim objArticleCategory As New InfoArticleCategory
                    objArticleCategory.ArticleID = articleid
                    objArticleCategory.CategoryID = CInt(value)


                    ' RemoveItem reads the same Common.ArticleCategoryAssignTree setting, so
                    ' adding and removing apply the same tree handling.
                    Dim i As Integer = AddArticleCategory(objArticleCategory, Common.ArticleCategoryAssignTree)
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
        ''' Always returns False, because categories are not added by type.
        ''' </summary>
        Public Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.AddItem
            Return False
        End Function

        ''' <summary>
        ''' value is parsed as the category ID, and the provider's Boolean is returned. Parse and
        ''' provider exceptions are swallowed and become False.
        ''' </summary>
        Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean Implements IDualListController.RemoveItem
            If (Common.UserCanEditArticle(userid, portalid)) Then

                Try

                    'delete item
                    Dim CategoryID As Integer = CInt(value)
                    Return DeleteArticleCategoryByArticleAndCategoryIDs(articleid, CategoryID, Common.ArticleCategoryAssignTree)

                Catch ex As Exception
                    Return False
                End Try

            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Always returns False, so removal has to go through the five-argument overload.
        ''' </summary>
        Public Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean Implements IDualListController.RemoveItem
            Return False
        End Function
#End Region

    End Class
End Namespace
