' Records and removes entries in an optional story-feed action table, and does nothing when that
' table is absent. AddAction and DeleteAction first call STUPInstalled, which queries the database
' for the table on every call, and then pass straight through to the data provider.
Option Strict Off
Namespace STUPAction
Public Module modSTUPActions
    Private Const myKey As String = "YOUR_STUP_KEY"

    ''' <summary>
    ''' Codes are grouped by module in blocks of ten, each block holding three actions such as add,
    ''' comment and rate, or album, media and comment.
    ''' </summary>
    Public Enum STUP_Actions
        'MyMG module
        RALRORAMyMGAlbumAdd = 230
        RALRORAMyMGMediaAdd = 231
        RALRORAMyMGCommentAdd = 232

        'DNNArticle Module
        ZLDNNDNNArticleAdd = 200
        ZLDNNDNNArticleCommentAdd = 201
        ZLDNNDNNArticleRateAdd = 202

        'MyArticle Module
        RALRORAMyArticleAdd = 210
        RALRORAMyArticleCommentAdd = 211
        RALRORAMyArticleRateAdd = 212

        'MMG Module
        ZLDNNMMGAlbumAdd = 220
        ZLDNNMMGMediaAdd = 221
        ZLDNNMMGCommentAdd = 222

    End Enum

    ''' <summary>
    ''' Returns the provider's result; when the table is missing or any exception occurs the
    ''' function falls through and returns 0, so callers cannot tell those cases apart.
    ''' </summary>
    Public Function AddAction(ByVal action As STUP_Actions, ByVal id As Integer, ByVal actionText As String, ByVal userid As Integer) As Integer
        Try
            If STUPInstalled() Then
                Return AddSMAction(id, action, actionText, Now, userid)
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Exceptions here reach the caller, unlike in AddAction.
    ''' </summary>
    Public Sub DeleteAction(ByVal id As Integer, ByVal action As STUP_Actions)
        If STUPInstalled() Then
            DeleteSMAction(id)
        End If
    End Sub

    Public Function AddSMAction(ByVal RelatedId As Integer, ByVal ActionTypID As Integer, ByVal ActionText As String, ByVal ActionDate As Date, ByVal UserID As Integer) As Integer
        Return DataProvider.Instance().AddSMAction(RelatedId, ActionTypID, ActionText, ActionDate, UserID)
    End Function

    Public Sub DeleteSMAction(ByVal ItemId As Integer)
        DataProvider.Instance().DeleteSMAction(ItemId)
    End Sub
    Public Function STUPInstalled() As Boolean
        Dim installed As Boolean = False
        Dim dr As IDataReader

        Dim sql As String
        ' The DNN provider replaces the {databaseOwner} and {objectQualifier} placeholders before
        ' running the query, which counts user tables with that name.
        sql = "select count(*) as c from dbo.sysobjects where id = object_id(N'{databaseOwner}{objectQualifier}SmartThinker_StoryFeed_Action') and OBJECTPROPERTY(id, N'IsTable') = 1"

        dr = DotNetNuke.Data.DataProvider.Instance().ExecuteSQL(sql.ToString)

        If dr.Read Then
            ' A count above zero means the table exists.
            If CInt(dr(0)) > 0 Then installed = True
        End If

        dr.Close()

        Return installed
    End Function

End Module
End Namespace
