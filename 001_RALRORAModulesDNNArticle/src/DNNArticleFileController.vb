' Reads and writes file records attached to articles. Each controller method passes its call to
' DataProvider.Instance(), and the read methods let DotNetNuke's CBO map the returned rows onto
' DNNArticleFileInfo objects by property name. DNNArticleFileInfo only holds values, so its
' property names are what CBO matches against columns and what the add and update calls read.
Imports System
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities

Public Class DNNArticleFileController

    Public Function GetDNNArticleFileByArticle(ArticleID As Integer) As List(Of DNNArticleFileInfo)
        ' CBO.FillCollection builds one DNNArticleFileInfo per row, so an article with no files
        ' gives an empty list.
        Return CBO.FillCollection(Of DNNArticleFileInfo)(DataProvider.Instance().GetDNNArticleFileByArticle(ArticleID))
    End Function

    Public Function GetDNNArticleFile(ItemId As Integer) As DNNArticleFileInfo
        ' CBO.FillObject maps the first row of the reader onto a new DNNArticleFileInfo.
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleFile(ItemId), GetType(DNNArticleFileInfo)), DNNArticleFileInfo)
    End Function

    Public Sub AddDNNArticleFile(ByVal obj As DNNArticleFileInfo)
        With obj
            ' Add and update send the same six values in the same order, so the provider gets the
            ' caller's ItemId on insert too.
            DataProvider.Instance().AddDNNArticleFile(.ArticleID, .ItemId, .URL, .Title, .ViewOrder, .ViewRoles)
        End With
    End Sub

    Public Sub UpdateDNNArticleFile(ByVal obj As DNNArticleFileInfo)
        With obj
            DataProvider.Instance().UpdateDNNArticleFile(.ArticleID, .ItemId, .URL, .Title, .ViewOrder, .ViewRoles)
        End With
    End Sub

    Public Sub DeleteDNNArticleFile(ItemId As Integer)
        DataProvider.Instance().DeleteDNNArticleFile(ItemId)
    End Sub

End Class

''' <summary>
''' The property names have to match the column names, because CBO maps rows onto this type by name.
''' </summary>
Public Class DNNArticleFileInfo

    Private _ArticleID As Integer
    Private _ItemID As Integer
    Private _URL As String
    Private _Title As String
    Private _ViewOrder As Integer
    Private _ViewRoles As String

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

    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal value As String)
            _URL = value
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
    Public Property ViewRoles() As String
        Get
            Return _ViewRoles
        End Get
        Set(ByVal value As String)
            _ViewRoles = value
        End Set
    End Property
    Public Property ViewOrder() As Integer
        Get
            Return _ViewOrder
        End Get
        Set(ByVal value As Integer)
            _ViewOrder = value
        End Set
    End Property


End Class
