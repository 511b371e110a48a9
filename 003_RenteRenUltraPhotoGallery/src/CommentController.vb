' Reads, adds and deletes photo comments through the data provider and maps rows to CommentInfo
' with CBO, without caching. Comments can be listed for one photo, or for a module and album with
' a maximum count and sort order that are passed straight to the provider.
Imports System
Imports DotNetNuke
Imports System.Collections
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities


Public Class CommentController

#Region "Public Methods"

        Public Shared Function [Get](ByVal itemId As Integer) As CommentInfo
            Return CType(CBO.FillObject(DataProvider.Instance().GetComment(itemId), GetType(CommentInfo)), CommentInfo)
        End Function

    Public Shared Function List(ByVal photoId As Integer) As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListComment(photoId), GetType(CommentInfo))
    End Function

    Public Shared Function List(ByVal moduleId As Integer, ByVal albumId As Integer, ByVal max As Integer, ByVal sortBy As String) As ArrayList
        Dim arr As ArrayList = CBO.FillCollection(DataProvider.Instance().ListComment(moduleId, albumId, max, sortBy), GetType(CommentInfo))
        Return arr
    End Function


    Public Shared Function Add(ByVal objComment As CommentInfo) As Integer
        Dim itemId As Integer

        ' The timestamp is always the server's current time, not a date set on objComment; the new
        ' comment's id is returned.
        itemId = DataProvider.Instance().AddComment(objComment.PhotoId, objComment.UserId, objComment.UserIP, objComment.UserFullName, objComment.Comment, objComment.Email, DateTime.Now)
        Return itemId
    End Function

    Public Shared Sub Delete(ByVal itemId As Integer)
        DataProvider.Instance().DeleteComment(itemId)
    End Sub

#End Region

End Class
