' Handles a module's tags and their links to articles. It lists tags in several filtered forms,
' finds tags by id, by name or by substring, and adds or removes tag-to-article links. Most calls
' go through the module's DataProvider and map rows with CBO. GetTagByString alone builds its own
' SQL and runs it through the framework's DotNetNuke.Data.DataProvider.
Option Strict On

Imports System.Collections.Generic
Imports DotNetNuke
Imports Microsoft.VisualBasic
Imports DotNetNuke.Common.Utilities
Public Class TagController
    Public Function GetTags(ByVal ModuleID As Integer) As List(Of TagInfo)
        Return CBO.FillCollection(Of TagInfo)(DataProvider.Instance().GetDNNArticleTags(ModuleID))
    End Function
    Public Function GetTagsNumber(ByVal ModuleID As Integer) As List(Of TagInfo)
        Return CBO.FillCollection(Of TagInfo)(DataProvider.Instance().GetDNNArticleTagsNumber(ModuleID))
    End Function
    Public Function GetTagsNumberMinNumber(ByVal ModuleID As Integer, ByVal minNumber As Integer) As List(Of TagInfo)
        Return CBO.FillCollection(Of TagInfo)(DataProvider.Instance().GetDNNArticleTagsNumberMinNumber(ModuleID, minNumber))
    End Function
    Public Function GetDNNArticleTagsNumberMinNumberByCategory(ByVal CategoryID As Integer, ByVal minNumber As Integer) As List(Of TagInfo)
        Return CBO.FillCollection(Of TagInfo)(DataProvider.Instance().GetDNNArticleTagsNumberMinNumberByCategory(CategoryID, minNumber))
    End Function
    ''' <summary>
    ''' Looks up one tag by its id within the given module.
    ''' </summary>
    Public Function GetTag(ByVal ModuleId As Integer, ByVal ItemId As Integer) As TagInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleTag(ModuleId, ItemId), GetType(TagInfo)), TagInfo)
    End Function
    ''' <summary>
    ''' Looks up one tag by name within the given module.
    ''' </summary>
    Public Function GetTag(ByVal ModuleId As Integer, ByVal name As String) As TagInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleTagByName(ModuleId, name), GetType(TagInfo)), TagInfo)
    End Function
    ''' <summary>
    ''' Runs a substring search on the trimmed name within one module, ordering results while
    ''' ignoring leading spaces in Tag. Single quotes are doubled before the text is placed in the
    ''' N'...' literal, so "rock'n" becomes like N'%rock''n%'. A null, empty or all-space name
    ''' produces the always-false 1=0 filter, giving an empty list instead of every tag.
    ''' </summary>
    Public Function GetTagByString(ByVal ModuleId As Integer, ByVal name As String) As List(Of TagInfo)
        Dim strSQL As String
        If name <> "" AndAlso name.Trim <> "" Then
            strSQL = "select ModuleId, ItemId,   Tag from {objectQualifier}RALRORA_DNNArticleTag where  " & _
            " ModuleId = " & ModuleId.ToString & " and Tag like N'%" & name.Trim.Replace("'", "''") & "%' order by ltrim(Tag)"
        Else
            strSQL = "select ModuleId, ItemId,   Tag from {objectQualifier}RALRORA_DNNArticleTag where  " & _
            " 1=0"
        End If
        Return CBO.FillCollection(Of TagInfo)(DotNetNuke.Data.DataProvider.Instance().ExecuteSQL(strSQL))
    End Function
    ''' <summary>
    ''' Returns the integer from the provider's add call; ItemId on the object is not sent.
    ''' </summary>
    Public Function Add(ByVal obj As TagInfo) As Integer
        With obj
            Return DataProvider.Instance().AddDNNArticleTag(.ModuleID, .Tag)
        End With
    End Function
    ''' <summary>
    ''' Sends Itemid so the provider can pick the row to change.
    ''' </summary>
    Public Sub Update(ByVal obj As TagInfo)
        With obj
            DataProvider.Instance().UpdateDNNArticleTag(.ModuleID, .Itemid, .Tag)
        End With
    End Sub
    Public Sub Delete(ByVal ModuleID As Integer, ByVal ItemId As Integer)
        DataProvider.Instance().DeleteDNNArticleTag(ModuleID, ItemId)
    End Sub
    Public Function GetArticleTags(ByVal ArticleID As Integer) As List(Of TagInfo)
        Return CBO.FillCollection(Of TagInfo)(DataProvider.Instance().GetDNNArticleTagsByArticleID(ArticleID))
    End Function
    ''' <summary>
    ''' Defaults to ordering by VIEWORDER DESC with approved set to True; the order text is passed
    ''' to the provider unchanged.
    ''' </summary>
    Public Function GetArticlesByTag(ByVal ModuleID As Integer, ByVal TagID As Integer, Optional ByVal ViewOrder As String = "VIEWORDER DESC", Optional ByVal approved As [Boolean] = True) As List(Of DNNArticleInfo)
        Return CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetDNNArticleTagInArticleByTagID(ModuleID, TagID, ViewOrder, approved))
    End Function
    Public Sub DeleteArticleTag(ByVal TagId As Integer, ByVal ArticleID As Integer)
        DataProvider.Instance().DeleteDNNArticleTagInArticle(TagId, ArticleID)
    End Sub
    Public Sub AddArticleTag(ByVal TagId As Integer, ByVal ArticleID As Integer)
        DataProvider.Instance().AddDNNArticleTagInArticle(TagId, ArticleID)
    End Sub
    Public Function GetDNNArticleTagsNumberByArticle(ByVal Moduleid As Integer, ByVal ArticleID As Integer) As List(Of TagInfo)
        Return CBO.FillCollection(Of TagInfo)(DataProvider.Instance().GetDNNArticleTagsNumberByArticle(Moduleid, ArticleID))
    End Function

End Class
