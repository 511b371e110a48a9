' Wraps the tag members of DataProvider, turning readers into TagInfo objects or ArrayLists
' through CBO and passing write values straight through.
Imports DotNetNuke.Common.Utilities

Public Class TagController

#Region " Public Methods "
    Public Shared Function [Get](ByVal itemId As Integer) As TagInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetTag(itemId), GetType(TagInfo)), TagInfo)
    End Function

    Public Shared Function List(ByVal moduleId As Integer, ByVal max As Integer, ByVal sortingField As String) As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListTag(moduleId, max, sortingField), GetType(TagInfo))
    End Function

    Public Shared Function ListByPhoto(ByVal photoId As Integer) As ArrayList
        Dim objCol As ArrayList
        objCol = CBO.FillCollection(DataProvider.Instance().ListTag(photoId), GetType(TagInfo))
        Return objCol
    End Function

    Public Shared Function Add(ByVal objTag As TagInfo) As Integer
        Dim itemId As Integer
        ' TagInfo.CreatedByUser fills the provider's Integer parameter named createdDate.
        itemId = DataProvider.Instance().AddTag(objTag.ModuleId, objTag.Tag, objTag.CreatedByUser)
        Return itemId
    End Function

    Public Shared Sub Delete(ByVal itemId As Integer)
        DataProvider.Instance().DeleteTag(itemId)
    End Sub

    ''' <summary>
    ''' Passes the whole tag string on unchanged; this class does no parsing.
    ''' </summary>
    Public Shared Sub EnsureTag(ByVal photoId As Integer, ByVal userId As Integer, ByVal tagString As String)
        DataProvider.Instance().EnsureTag(photoId, userId, tagString)
    End Sub
#End Region
End Class
