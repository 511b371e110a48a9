Imports DotNetNuke.Common.Utilities

''' <summary>
''' Reads and writes article comments. Only GetNotHiddenByDNNArticle filters what readers see.
''' </summary>
Public Class DNNArticleCommentController
    ''' <summary>
    ''' Reads one comment by ID. CBO.FillObject copies columns onto properties with matching names,
    ''' closes the reader, and returns Nothing when no row comes back, so callers must check the
    ''' result.
    ''' </summary>
    Public Function [Get](ByVal commentID As Integer) As DNNArticleCommentInfo
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.GetDNNArticleComment(commentID)
        Dim res As DNNArticleCommentInfo = CType(CBO.FillObject(reader, GetType(DNNArticleCommentInfo)), DNNArticleCommentInfo)
        Return res
    End Function

    ''' <summary>
    ''' Returns every stored comment, Hidden ones included, with the text exactly as stored.
    ''' </summary>
    Public Function List() As ArrayList
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.ListDNNArticleComment()
        Dim res As ArrayList = CBO.FillCollection(reader, GetType(DNNArticleCommentInfo))
        Return res
    End Function

    ''' <summary>
    ''' Uses the same provider query as GetNotHiddenByDNNArticle, but nothing is dropped and Comment
    ''' is not passed through pubModule.Fliter. Hidden and blank comments come back too, in the
    ''' provider's order.
    ''' </summary>
    Public Function GetByDNNArticle(ByVal itemID As Integer) As ArrayList
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.GetDNNArticleCommentByDNNArticle(itemID)
        Dim res As ArrayList = CBO.FillCollection(reader, GetType(DNNArticleCommentInfo))
        Return res
    End Function
    ''' <summary>
    ''' Lists a module's comments without any Hidden filter. Which rows match is decided inside the
    ''' provider call.
    ''' </summary>
    Public Function GetByModuleID(ByVal moduleid As Integer) As ArrayList
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.GetDNNArticleCommentByModuleID(moduleid)
        Dim res As ArrayList = CBO.FillCollection(reader, GetType(DNNArticleCommentInfo))
        Return res
    End Function
    ''' <summary>
    ''' Both IDs go to the provider unchanged, and neither is checked here.
    ''' </summary>
    Public Function GetByModuleIDUserID(ByVal moduleid As Integer, ByVal UserID As Integer) As ArrayList
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.GetDNNArticleCommentByModuleIDUserID(moduleid, UserID)
        Dim res As ArrayList = CBO.FillCollection(reader, GetType(DNNArticleCommentInfo))
        Return res
    End Function
    ''' <summary>
    ''' The second argument is named UserID, but it is passed as the author filter of
    ''' GetDNNArticleCommentByModuleIDAuthorID, unlike in GetByModuleIDUserID.
    ''' </summary>
    Public Function GetByModuleIDAuthorID(ByVal moduleid As Integer, ByVal UserID As Integer) As ArrayList
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.GetDNNArticleCommentByModuleIDAuthorID(moduleid, UserID)
        Dim res As ArrayList = CBO.FillCollection(reader, GetType(DNNArticleCommentInfo))
        Return res
    End Function
    ''' <summary>
    ''' Keeps comments that are not Hidden and contain text other than whitespace. In VB a Nothing
    ''' string equals "", so the first text test also stops Trim from running on Nothing.
    ''' </summary>
    Public Function GetNotHiddenByDNNArticle(ByVal itemID As Integer) As ArrayList
        ' Despite its name, reader is already the filled list. FillCollection uses up the provider
        ' reader before the loop starts.
        Dim reader As ArrayList = CBO.FillCollection(DataProvider.Instance().GetDNNArticleCommentByDNNArticle(itemID), GetType(DNNArticleCommentInfo))
        Dim newarr As New ArrayList
        Dim o As DNNArticleCommentInfo
        For Each o In reader
            ' Example: a comment with Hidden True is skipped at once. A Comment of "   " passes
            ' the first text test, but Trim gives "", so it is skipped. "Hi" with Hidden False is
            ' kept.
            If Not o.Hidden AndAlso o.Comment <> "" AndAlso o.Comment.Trim <> "" Then
                ' The filtered text is set only on these copies. Passing one to Update would store
                ' it.
                o.Comment = pubModule.Fliter(o.Comment)
                ' Kept items stay in the order the provider returned them.
                newarr.Add(o)
            End If
        Next
        ' A new list is always returned, so when no comment qualifies the caller gets an empty
        ' list, not Nothing.
        Return newarr
    End Function
    ''' <summary>
    ''' CommentID and ArticleTitle are not sent. Update does not send ArticleTitle either.
    ''' </summary>
    Public Function Add(ByVal objDNNArticleComment As DNNArticleCommentInfo) As Integer
        ' Arguments are positional and must match the provider's parameter order. The provider's
        ' integer result is returned unchanged.
        Return DataProvider.Instance().AddDNNArticleComment(objDNNArticleComment.DNNArticleID, objDNNArticleComment.CreatedByUser, objDNNArticleComment.CreatedDate, objDNNArticleComment.Title, objDNNArticleComment.Comment, objDNNArticleComment.Rating, objDNNArticleComment.CreatedUserIP, objDNNArticleComment.Hidden, objDNNArticleComment.CreatedByUserID, objDNNArticleComment.Email, objDNNArticleComment.Website)
    End Function

    Public Sub Update(ByVal objDNNArticleComment As DNNArticleCommentInfo)
        ' Every field except ArticleTitle is written, so an object built with default values
        ' overwrites stored ones such as CreatedDate and CreatedUserIP. Load the object with Get
        ' before changing fields.
        DataProvider.Instance().UpdateDNNArticleComment(objDNNArticleComment.CommentID, objDNNArticleComment.DNNArticleID, objDNNArticleComment.CreatedByUser, objDNNArticleComment.CreatedDate, objDNNArticleComment.Title, objDNNArticleComment.Comment, objDNNArticleComment.Rating, objDNNArticleComment.CreatedUserIP, objDNNArticleComment.Hidden, objDNNArticleComment.CreatedByUserID, objDNNArticleComment.Email, objDNNArticleComment.Website)
    End Sub

    Public Sub Delete(ByVal commentID As Integer)
        ' Deletes by ID alone, with no check on the article or module.
        DataProvider.Instance().DeleteDNNArticleComment(commentID)
    End Sub

End Class
