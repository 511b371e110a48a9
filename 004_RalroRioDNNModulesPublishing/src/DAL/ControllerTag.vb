' Reads tags from the DataProvider singleton into InfoTag objects and writes InfoTag fields back
' to the provider as separate arguments. Adding comes in two overloads, one of which takes extra
' locale strings, and Import uses the shorter one. SelectData exposes the full tag list to generic
' callers.
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Namespace DAL
Public Class ControllerTag
    Implements IImportable, ISelectData

#Region " Methods "

    Public Function GetTags(ByVal PortalID As Integer, ByVal Locale As String) As List(Of InfoTag)
        Return CBO.FillCollection(Of InfoTag)(DataProvider.Instance().GetTag_s(PortalID, Locale))
    End Function
    Public Function GetTagsByType(ByVal PortalID As Integer, ByVal Type As Integer, ByVal Locale As String) As List(Of InfoTag)
        Return CBO.FillCollection(Of InfoTag)(DataProvider.Instance().GetTag_sByType(PortalID, Type, Locale))
    End Function
    ''' <summary>
    ''' Returns Nothing when the provider yields no row for this TagID and PortalID pair.
    ''' </summary>
    Public Function GetTag(ByVal TagID As Integer, ByVal PortalID As Integer) As InfoTag
        Return CBO.FillObject(DataProvider.Instance().GetTag_(TagID, PortalID), GetType(InfoTag))
    End Function

    ''' <summary>
    ''' An item that is not an InfoTag throws InvalidCastException. The import stores only the
    ''' Locale and SiblingID already on the tag and passes no other locale strings.
    ''' </summary>
    Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
        Return AddTag(CType(item, InfoTag))
    End Function
    Public Function AddTag(ByVal objTag_ As InfoTag) As Integer
        Return DataProvider.Instance.AddTag_(objTag_.PortalID, objTag_.Name, objTag_.Type, objTag_.Locale, objTag_.SiblingID)
    End Function
    Public Function AddTag(ByVal objTag_ As InfoTag, ByVal AllLocaleString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
        Return DataProvider.Instance.AddTag_(objTag_.PortalID, objTag_.Name, objTag_.Type, objTag_.Locale, objTag_.SiblingID, AllLocaleString, DefaultLocale, CurrentLocale)
    End Function
    ''' <summary>
    ''' Only Name and Type can change here, because Locale and SiblingID are not sent. TagID and
    ''' PortalID are passed alongside them.
    ''' </summary>
    Public Sub UpdateTag(ByVal objTag_ As InfoTag)
        DataProvider.Instance().UpdateTag_(objTag_.TagID, objTag_.PortalID, objTag_.Name, objTag_.Type)
    End Sub

    Public Sub DeleteTag(ByVal TagID As Integer)
        DataProvider.Instance().DeleteTag_(TagID)
    End Sub

#End Region
    ''' <summary>
    ''' isadmin and RalroRioModuleID are ignored; every caller gets all tags for the portal and
    ''' locale.
    ''' </summary>
    Public Function SelectData(ByVal PortalId As Integer, ByVal isadmin As Boolean, ByVal RalroRioModuleID As Integer, ByVal Locale As String) As Object Implements ISelectData.SelectData
        Return GetTags(PortalId, Locale)
    End Function
End Class
End Namespace
