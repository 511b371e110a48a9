' Reads and writes the numbered pages of an article. Each controller method passes its call to
' DataProvider.Instance(), and CBO maps the returned rows onto DNNArticlePageInfo by property
' name. GetLastPageNumber is built on GetDNNArticlePageByArticle rather than on a query of its
' own.
Imports System
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities

Public Class DNNArticlePageController

    Public Function GetDNNArticlePageByArticle(ArticleID As Integer) As List(Of DNNArticlePageInfo)
        ' Returns an empty list when the article has no pages.
        Return CBO.FillCollection(Of DNNArticlePageInfo)(DataProvider.Instance().GetDNNArticlePageByArticle(ArticleID))
    End Function
    ''' <summary>
    ''' moduleID and userid go to the provider unchanged; this class does no filtering of its own.
    ''' </summary>
    Public Function GetDNNArticlePageByModule(moduleID As Integer, userid As Integer) As List(Of DNNArticlePageInfo)
        Return CBO.FillCollection(Of DNNArticlePageInfo)(DataProvider.Instance().GetDNNArticlePageByModule(moduleID, userid))
    End Function


    Public Function GetDNNArticlePage(ItemId As Integer) As DNNArticlePageInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticlePage(ItemId), GetType(DNNArticlePageInfo)), DNNArticlePageInfo)
    End Function

    ''' <summary>
    ''' Selects by article and page number rather than by ItemId, and CBO maps the first row
    ''' returned.
    ''' </summary>
    Public Function GetDNNArticlePageByNumber(ArticleID As Integer, Page As Integer) As DNNArticlePageInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticlePageByNumber(ArticleID, Page), GetType(DNNArticlePageInfo)), DNNArticlePageInfo)
    End Function
    ''' <summary>
    ''' Returns the provider's integer result unchanged, and sends ItemId along with the page
    ''' fields.
    ''' </summary>
    Public Function AddDNNArticlePage(ByVal obj As DNNArticlePageInfo) As Integer
        With obj
            Return DataProvider.Instance().AddDNNArticlePage(.ArticleID, .ItemId, .Content, .Page, .Title)
        End With
    End Function

    Public Sub UpdateDNNArticlePage(ByVal obj As DNNArticlePageInfo)
        With obj
            DataProvider.Instance().UpdateDNNArticlePage(.ArticleID, .ItemId, .Content, .Page, .Title)
        End With
    End Sub

    Public Sub DeleteDNNArticlePage(ItemId As Integer)
        DataProvider.Instance().DeleteDNNArticlePage(ItemId)
    End Sub

    ''' <summary>
    ''' Takes Page from the last element of the list in the provider's order, so the result is the
    ''' highest page number only if that order is by page. An article with no pages gives 0.
    ''' </summary>
    Public Function GetLastPageNumber(articleid As Integer) As Integer
        Dim pages As List(Of DNNArticlePageInfo) = GetDNNArticlePageByArticle(articleid)
        If pages.Count > 0 Then
            Return pages(pages.Count - 1).Page
        Else
            Return 0
        End If
    End Function

End Class

''' <summary>
''' Property names match the columns CBO maps and the values that the add and update calls send.
''' </summary>
Public Class DNNArticlePageInfo

    Private _ArticleID As Integer
    Private _ItemID As Integer
    Private _Content As String
    Private _Page As Integer
    Private _Title As String

    Public Property ArticleID() As Integer
        Get
            Return _ArticleID
        End Get
        Set(ByVal value As Integer)
            _ArticleID = value
        End Set
    End Property

    Public Property ItemId() As Integer
        Get
            Return _ItemID
        End Get
        Set(ByVal value As Integer)
            _ItemID = value
        End Set
    End Property

    Public Property Content() As String
        Get
            Return _Content
        End Get
        Set(ByVal value As String)
            _Content = value
        End Set
    End Property
    Public Property Page() As Integer
        Get
            Return _Page
        End Get
        Set(ByVal value As Integer)
            _Page = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

End Class
