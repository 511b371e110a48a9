' Reads and writes the links between articles and roles, sending each call straight to
' DataProvider and mapping rows to InfoArticleRoles with DotNetNuke's CBO. Import lets a generic
' importer add a row. AddArticleRolesForPublicationTab uses its own provider routine in place of
' the plain add.
Imports System.Collections.Generic

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Namespace DAL

Public Class ControllerArticleRoles
    Implements IImportable

    ''' <summary>
    ''' Deletes by the article and role pair, where DeleteArticle_Roles_ deletes by row ID.
    ''' </summary>
    Public Sub DeleteArticelRoleForArticleIDAndRoleID(ByVal ArticleID As Integer, ByVal RoleID As Integer)
        DataProvider.Instance().DeleteArticelRoleForArticleIDAndRoleID(ArticleID, RoleID)
    End Sub

#Region "GetMethods"

    Public Function GetAllRolesForArticle(ByVal ArticleID As Integer) As List(Of InfoArticleRoles)

        Return CBO.FillCollection(Of InfoArticleRoles)(DataProvider.Instance().GetAllRolesForArticle(ArticleID))

    End Function

    Function GetArticleRole(ByVal ID As Integer) As InfoArticleRoles

        ' CBO.FillObject gives Nothing when the reader has no row, so callers must check the
        ' result.
        Return CType(CBO.FillObject(DataProvider.Instance().GetArticle_Roles_(ID), GetType(InfoArticleRoles)), InfoArticleRoles)

    End Function

#End Region

#Region "Business Object Methods"

    Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
        ' Casts the untyped item, so anything other than an InfoArticleRoles throws
        ' InvalidCastException; returns AddArticleRoles' result.
        Return AddArticleRoles(CType(item, InfoArticleRoles))
    End Function

    Public Function AddArticleRoles(ByVal objArticle_Roles_ As InfoArticleRoles) As Integer

        Return DataProvider.Instance().AddArticle_Roles_(objArticle_Roles_.ArticleID, objArticle_Roles_.RoleID)

    End Function

    ''' <summary>
    ''' Note: We do not need to add entries to ArticleRoles for the Publication of Drafts or Archives
    ''' Access is all granted via the Module!
    ''' </summary>
    Public Function AddArticleRolesForPublicationTab(ByVal objArticle_Roles_ As InfoArticleRoles) As Integer

        Return DataProvider.Instance().AddArticle_Roles_ForPublicationTab_(objArticle_Roles_.ArticleID, objArticle_Roles_.RoleID)

    End Function

    Public Sub UpdateArticleRoles(ByVal objArticle_Roles_ As InfoArticleRoles)

        ' Overwrites ArticleID and RoleID on the row with the given ID.
        DataProvider.Instance().UpdateArticle_Roles_(objArticle_Roles_.ID, objArticle_Roles_.ArticleID, objArticle_Roles_.RoleID)

    End Sub

    Public Sub DeleteArticle_Roles_(ByVal ID As Integer)

        DataProvider.Instance().DeleteArticle_Roles_(ID)

    End Sub

#End Region

End Class

End Namespace
