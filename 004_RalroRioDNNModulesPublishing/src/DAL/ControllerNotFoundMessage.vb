' Reads and saves the per-portal not-found message through the DataProvider singleton, mapping the
' returned row to InfoNotFoundMessage.
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Namespace DAL
Public Class ControllerNotFoundMessage

    Public Function GetNotFoundMessage(ByVal PortalID As Integer, ByVal Locale As String, ByVal DefaultLocale As String) As InfoNotFoundMessage
        Return CBO.FillObject(DataProvider.Instance().GetNotFoundMessage_s(PortalID, Locale, DefaultLocale), GetType(InfoNotFoundMessage))
    End Function

    Public Sub UpdateNotFoundMessage(ByVal objNotFoundMsg_ As InfoNotFoundMessage)
        ' The first argument is always -1 rather than an ID taken from the object. Only PortalID,
        ' Title, Description and Locale come from the object.
        DataProvider.Instance().UpdateNotFoundMessage_(-1, objNotFoundMsg_.PortalID, _
                    objNotFoundMsg_.Title, objNotFoundMsg_.Description, objNotFoundMsg_.Locale)
    End Sub

End Class
End Namespace
