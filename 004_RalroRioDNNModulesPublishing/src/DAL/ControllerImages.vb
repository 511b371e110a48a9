' Reads and writes article images through the DataProvider singleton, and turns each returned data
' reader into InfoImages objects with CBO. Every method makes a single provider call, so no state
' is kept between calls and they can run in any order. Import lets a generic importer add images
' by passing untyped objects on to AddImage.
Imports System.Data
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.collections.Generic
Namespace DAL
Public Class ControllerImages
    Implements IImportable

    Public Function GetImagesForArticle(ByVal ArticleID As Integer) As List(Of InfoImages)
        Return CBO.FillCollection(Of InfoImages)(DataProvider.Instance().GetImages_For_Article(ArticleID))
    End Function
    ''' <summary>
    ''' Returns the provider's reader without mapping it, so the caller owns the reader and must
    ''' close it. The list version instead hands the reader straight to CBO.
    ''' </summary>
    Public Function GetImagesForArticle_AsIDataReader(ByVal ArticleID As Integer) As IDataReader
        Return DataProvider.Instance.GetImages_For_Article(ArticleID)
    End Function
    Public Function GetImage(ByVal ImageID As Integer, ByVal OrderIndex As Integer) As InfoImages
        Return CBO.FillObject(DataProvider.Instance().GetImages_(ImageID, OrderIndex), GetType(InfoImages))
    End Function

    Public Function GetImage(ByVal ImageID As Integer) As InfoImages
        Return CBO.FillObject(DataProvider.Instance().GetImages_(ImageID), GetType(InfoImages))
    End Function

    ''' <summary>
    ''' Only OrderDirection is normalised: "desc" reaches the provider as "DESC". OrderBy and the
    ''' comma-separated ID strings pass through unchanged, and a Nothing OrderDirection throws
    ''' before any query runs.
    ''' </summary>
    Public Function GetImagesWithFiltersEXPORT(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, ByVal CommaSeparatedArticleIDs As String, ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean) As List(Of InfoImages)
        Return CBO.FillCollection(Of InfoImages)(DataProvider.Instance().GetImages_WithFilters_EXPORT(PortalID, CommaSeparatedCategoryIDs, CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, CommaSeparatedArticleIDs, Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection.ToUpper(), TopCount, IncludeExpired))
    End Function

    ''' <summary>
    ''' Any object that is not an InfoImages makes CType throw InvalidCastException. Otherwise the
    ''' result is whatever integer AddImage gets back from the provider.
    ''' </summary>
    Public Function Import(ByVal anImage As Object) As Integer Implements IImportable.Import
        Return AddImage(CType(anImage, InfoImages))
    End Function

    Public Function AddImage(ByVal anImage As InfoImages) As Integer
        Return DataProvider.Instance().AddImages_(anImage)
    End Function

    Public Sub UpdateImage(ByVal anImage As InfoImages)
        DataProvider.Instance().UpdateImages_(anImage)
    End Sub

    Public Sub DeleteImage(ByVal ImageID As Integer)
        DataProvider.Instance().DeleteImages_(ImageID)
    End Sub

    Public Sub AddLocaleImages(ByVal OldArticleID As Integer, ByVal NewArticleID As Integer, ByVal Locale As String)
        DataProvider.Instance().AddLocaleImages_(OldArticleID, NewArticleID, Locale)
    End Sub
End Class
End Namespace
