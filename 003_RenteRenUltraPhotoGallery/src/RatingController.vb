' Passes rating calls through to DataProvider. Add unpacks the RatingInfo fields and does not call
' IsDuplicated itself, so duplicate checking is left to the caller.
Imports DotNetNuke.Common.Utilities

Public Class RatingController

#Region " Methods "

    Public Shared Function Add(ByVal objRating As RatingInfo) As Integer
        Return DataProvider.Instance().AddRating(objRating.UserId, objRating.UserIP, objRating.PhotoId, objRating.Rating)
    End Function

    Public Shared Function IsDuplicated(ByVal photoId As Integer, ByVal userId As Integer, ByVal userIP As String) As Boolean
        Return DataProvider.Instance().IsDuplicatedRating(photoId, userId, userIP)
    End Function

#End Region

End Class
