Namespace Business

    ''' <summary>
    ''' A comment left with a workflow action (a change, a submission, a rejection, a reaction on a
    ''' blog), and its author.
    ''' </summary>
    <Serializable()> _
    Public Class CommentInfo

        ''' <summary>
        ''' -1 marks a comment not yet stored; AddComment overwrites CommentId with the id the data
        ''' provider returns, while ContentId and UserID go to the provider as they stand, -1 when
        ''' unset.
        ''' </summary>
        Private _CommentId As Integer = -1
        ''' <summary>
        ''' Text fields start as "" so the provider receives an empty string, not Nothing, for any
        ''' author detail left unset.
        ''' </summary>
        Private _Comment As String = ""
        Private _ContentId As Integer = -1
        Private _UserID As Integer = -1
        Private _AuthorEmail As String = ""
        Private _AuthorUserName As String = ""
        Private _AuthorFirstName As String = ""
        Private _AuthorLastName As String = ""

        Public Property CommentId() As Integer
            Get
                Return _CommentId
            End Get
            Set(ByVal value As Integer)
                _CommentId = value
            End Set
        End Property

        Public Property Comment() As String
            Get
                Return _Comment
            End Get
            Set(ByVal value As String)
                _Comment = value
            End Set
        End Property

        Public Property ContentId() As Integer
            Get
                Return _ContentId
            End Get
            Set(ByVal value As Integer)
                _ContentId = value
            End Set
        End Property

        Public Property UserID() As Integer
            Get
                Return _UserID
            End Get
            Set(ByVal value As Integer)
                _UserID = value
            End Set
        End Property

        Public Property AuthorEmail() As String
            Get
                Return _AuthorEmail
            End Get
            Set(ByVal value As String)
                _AuthorEmail = value
            End Set
        End Property

        Public Property AuthorUserName() As String
            Get
                Return _AuthorUserName
            End Get
            Set(ByVal value As String)
                _AuthorUserName = value
            End Set
        End Property

        Public Property AuthorFirstName() As String
            Get
                Return _AuthorFirstName
            End Get
            Set(ByVal value As String)
                _AuthorFirstName = value
            End Set
        End Property

        Public Property AuthorLastName() As String
            Get
                Return _AuthorLastName
            End Get
            Set(ByVal value As String)
                _AuthorLastName = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Keeps the comments of the workflow by target: a module (its origin module) or a page.
    ''' </summary>
    Public Module CommentController

        ''' <summary>
        ''' Stores through the data provider, writes the new id back into the caller's CommentInfo
        ''' and returns it too; the provider takes AuthorEmail after AuthorUserName, an order unlike
        ''' the fields', to keep when changing either side.
        ''' </summary>
        Public Function AddComment(ByVal target As WorkflowTarget, ByVal targetId As Integer, ByVal comment As CommentInfo) As Integer
            comment.CommentId = Data.DataProvider.Instance().AddComment(target, targetId, comment.ContentId, comment.UserID, comment.Comment, comment.AuthorUserName, comment.AuthorEmail, comment.AuthorFirstName, comment.AuthorLastName)
            Return comment.CommentId
        End Function

        ''' <summary>
        ''' Hands only the target and its id to the provider's DeleteComments; no content id or user
        ''' narrows the deletion here.
        ''' </summary>
        Public Sub DeleteComments(ByVal target As WorkflowTarget, ByVal targetId As Integer)
            Data.DataProvider.Instance().DeleteComments(target, targetId)
        End Sub

    End Module

End Namespace
