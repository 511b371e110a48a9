' Reads and writes, per module, CSS rules for tags, each carrying a MinNumber and MaxNumber range.
' It passes the info object's fields straight to DataProvider and maps rows back with CBO.
Option Strict On

Imports System.Collections.Generic
Imports DotNetNuke
Imports Microsoft.VisualBasic
Imports DotNetNuke.Common.Utilities
Public Class TagCSSController

    Public Function GetTagCSSs(ByVal ModuleID As Integer) As List(Of TagCSSInfo)
        Return CBO.FillCollection(Of TagCSSInfo)(DataProvider.Instance().GetDNNArticleTagCSSs(ModuleID))
    End Function
    Public Function GetTagCSS(ByVal ModuleId As Integer, ByVal ItemId As Integer) As TagCSSInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleTagCSS(ModuleId, ItemId), GetType(TagCSSInfo)), TagCSSInfo)

    End Function
    ''' <summary>
    ''' Add sends no ItemID, while Update sends it to pick the row to change.
    ''' </summary>
    Public Sub Add(ByVal obj As TagCSSInfo)
        With obj
            DataProvider.Instance().AddDNNArticleTagCSS(.ModuleID, .MinNumber, .MaxNumber, .TagCSS)
        End With
    End Sub
    Public Sub Update(ByVal obj As TagCSSInfo)
        With obj
            DataProvider.Instance().UpdateDNNArticleTagCSS(.ModuleID, .ItemID, .MinNumber, .MaxNumber, .TagCSS)
        End With
    End Sub
    Public Sub Delete(ByVal ModuleID As Integer, ByVal ItemId As Integer)
        DataProvider.Instance().DeleteDNNArticleTagCSS(ModuleID, ItemId)
    End Sub

End Class
